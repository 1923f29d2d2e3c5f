-- Stand-in for SQL Server: procedure SP_sonar @sifra_art, @sifra_oe (or the unit group @Sif_GrOrg
-- when @sifra_oe is NULL), @sifra_grnar, [@Sifra_KatSts], @vlez OUTPUT, @izlez OUTPUT: the
-- quantities of the article still open (ordered less realised) in the unit's orders not realised
-- whose type (TipNarac) is of the order group @sifra_grnar, @vlez of the types that bring goods
-- in (VlIzl V), @izlez of those that take them out (I); the order screens and the issue documents
-- show izlez - vlez as reserved stock.
SELECT COALESCE(SUM(CASE WHEN t.VlIzl = 'V' THEN s.Kolic - COALESCE(s.Realiz_Kolic, 0) END), 0) AS vlez,
       COALESCE(SUM(CASE WHEN t.VlIzl = 'I' THEN s.Kolic - COALESCE(s.Realiz_Kolic, 0) END), 0) AS izlez
FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
WHERE s.Sifra_Art = @sifra_art AND CAST(t.Sifra_GrNar AS INTEGER) = CAST(@sifra_grnar AS INTEGER)
  AND (n.Sifra_oe = @sifra_oe OR (@sifra_oe IS NULL AND n.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg)))
  AND COALESCE(n.Realiziran, 'N') <> 'D' AND COALESCE(s.Realiziran, 'N') <> 'D'
  AND (@Sifra_KatSts IS NULL OR s.Sifra_KatStatus = @Sifra_KatSts);
