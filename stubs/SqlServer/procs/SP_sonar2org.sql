-- Stand-in for SQL Server: procedure SP_sonar2org @sifra_art, @sifra_oe, @sifra_oe2, @sifra_grnar,
-- [@Sifra_KatSts], @vlez OUTPUT, @izlez OUTPUT (the order screens with Konfig grpzalnar1/2: reserved
-- stock over two units, MaskNarStavki.NapolniRezerv): as SP_sonar, the quantities of the article
-- still open in the orders not realised of units @sifra_oe and @sifra_oe2 whose type is of the
-- order group @sifra_grnar, @vlez of the types that bring goods in, @izlez of those that take them out.
SELECT COALESCE(SUM(CASE WHEN t.VlIzl = 'V' THEN s.Kolic - COALESCE(s.Realiz_Kolic, 0) END), 0) AS vlez,
       COALESCE(SUM(CASE WHEN t.VlIzl = 'I' THEN s.Kolic - COALESCE(s.Realiz_Kolic, 0) END), 0) AS izlez
FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
WHERE s.Sifra_Art = @sifra_art AND CAST(t.Sifra_GrNar AS INTEGER) = CAST(@sifra_grnar AS INTEGER)
  AND n.Sifra_oe IN (@sifra_oe, @sifra_oe2)
  AND COALESCE(n.Realiziran, 'N') <> 'D' AND COALESCE(s.Realiziran, 'N') <> 'D'
  AND (@Sifra_KatSts IS NULL OR s.Sifra_KatStatus = @Sifra_KatSts);
