-- Stand-in for SQL Server: procedure SP_Pregl_Dok_Stavr_MagStavr (a-pecetik_serbr with Konfig
-- SerBrVoMagStavr, the labels' dialog NorrelorFormEtik): per article of the document @Sifra_Oe /
-- @Sifra_Dok / @Broj_Dok, its name and pieces in a set (SodrziEd), the quantity of its items
-- (Stavr) and how many warehouse items (MagStavr) already carry a serial code for the 1st, 2nd and
-- 3rd piece of a set (LotSer's RbrVoSet of the code).
SELECT s.Sifra_Art, k.ImeArt, COALESCE(k.SodrziEd, 0) AS SodrziEd, SUM(s.Kolic) AS KolicStavr,
    COALESCE((SELECT SUM(ABS(m.Kolic)) FROM MagStavr m LEFT JOIN LotSer l ON l.SpecOzn = m.SpecOzn
              WHERE m.DokrID = d.DokrID AND m.Sifra_Art = s.Sifra_Art AND COALESCE(l.RbrVoSet, 1) = 1), 0) AS KolicMS1,
    COALESCE((SELECT SUM(ABS(m.Kolic)) FROM MagStavr m JOIN LotSer l ON l.SpecOzn = m.SpecOzn
              WHERE m.DokrID = d.DokrID AND m.Sifra_Art = s.Sifra_Art AND l.RbrVoSet = 2), 0) AS KolicMS2,
    COALESCE((SELECT SUM(ABS(m.Kolic)) FROM MagStavr m JOIN LotSer l ON l.SpecOzn = m.SpecOzn
              WHERE m.DokrID = d.DokrID AND m.Sifra_Art = s.Sifra_Art AND l.RbrVoSet = 3), 0) AS KolicMS3
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
GROUP BY s.Sifra_Art, k.ImeArt, k.SodrziEd, d.DokrID
ORDER BY MIN(s.RBr);
