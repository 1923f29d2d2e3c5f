-- Stand-in for SQL Server: procedure sp_daj_zal_rez @Sifra_Oe, @Sifra_Art, [@Sifra_Oe2], @Sifra_Nar,
-- @Sifra_Kup, @KojaCena, [@Sifra_GrNar] (UnvNarLogist.DajZalRez; a-nar_pat with Konfig paknarsys D,
-- the order taken over from a pro-forma, MaskNarStavki.NapolniRezKolic_PakNarSys): one row for the
-- article @Sifra_Art (KatArt) with its VAT rate, price (@KojaCena '1' the retail price MalCena,
-- otherwise the wholesale DogCena) and cost (Nabavna), Zaliha its stock in units @Sifra_Oe and
-- @Sifra_Oe2 (Stavr: in minus out) and Rezerv what their open orders (Naracki/StaNaracki not
-- realised, ordered less realised) of the order group @Sifra_GrNar (else the group of order type
-- @Sifra_Nar; with neither, of every type) still take out less what they bring in, as SP_sonar2org. @Sifra_Kup does not narrow it.
SELECT k.Sifra_Art AS sifra_art, k.ImeArt AS imeart, k.EdMera AS edmera, COALESCE(k.Nom, '') AS nom,
       COALESCE(k.alt_sifra, '') AS alt_sifra, COALESCE(t.ProcOsn, 0) AS posn, k.Sifra_Tar AS ptar,
       COALESCE(CASE WHEN @KojaCena = '1' THEN k.MalCena ELSE k.DogCena END, 0) AS ProdCena,
       COALESCE(k.Nabavna, 0) AS CenaSoa,
       (SELECT COALESCE(SUM(CASE WHEN tn.VlIzl = 'I' THEN 1 WHEN tn.VlIzl = 'V' THEN -1 ELSE 0 END * (s.Kolic - COALESCE(s.Realiz_Kolic, 0))), 0)
          FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID JOIN TipNarac tn ON tn.Sifra_Nar = n.Sifra_nar
         WHERE s.Sifra_Art = k.Sifra_Art
           AND (COALESCE(@Sifra_GrNar, (SELECT Sifra_GrNar FROM TipNarac WHERE Sifra_Nar = CAST(@Sifra_Nar AS INTEGER))) IS NULL
                OR CAST(tn.Sifra_GrNar AS INTEGER) = CAST(COALESCE(@Sifra_GrNar, (SELECT Sifra_GrNar FROM TipNarac WHERE Sifra_Nar = CAST(@Sifra_Nar AS INTEGER))) AS INTEGER))
           AND CAST(n.Sifra_oe AS INTEGER) IN (CAST(@Sifra_Oe AS INTEGER), CAST(@Sifra_Oe2 AS INTEGER))
           AND COALESCE(n.Realiziran, 'N') <> 'D' AND COALESCE(s.Realiziran, 'N') <> 'D') AS Rezerv,
       (SELECT COALESCE(SUM(CASE WHEN r.VlIzl = 'V' THEN r.Kolic ELSE -r.Kolic END), 0) FROM Stavr r
         WHERE r.Sifra_Art = k.Sifra_Art AND r.Sifra_OE IN (CAST(@Sifra_Oe AS INTEGER), CAST(@Sifra_Oe2 AS INTEGER))) AS Zaliha
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE k.Sifra_Art = @Sifra_Art;
