-- Stand-in for SQL Server: procedure SP_PodigniMagStavr_DokrID1 (a-zprerab "Prevzemi" when the cost
-- unit keeps lots, MaskZapPrerab; MaskMagZapPrerab): the warehouse items (MagStavr) of the material
-- document @DokrID, one a lot, with the article's name and unit, its tariff and rate, and the price
-- of the document's item of that article.
SELECT m.Sifra_Art, k.ImeArt, k.EdMera, m.Kolic, 0 AS Alt_Kolic, m.LotBr,
    COALESCE(s.PTar, k.Sifra_Tar) AS Sifra_Tar, COALESCE(s.POsn, t.ProcOsn, 0) AS ProcOsn,
    COALESCE(s.DokCena, 0) AS DokCena, COALESCE(s.DanDokCena, 'N') AS DanDokCena
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
     LEFT JOIN Stavr s ON s.DokrID = m.DokrID AND s.Sifra_Art = m.Sifra_Art
        AND s.RBr = (SELECT MIN(x.RBr) FROM Stavr x WHERE x.DokrID = m.DokrID AND x.Sifra_Art = m.Sifra_Art)
WHERE m.DokrID = @DokrID
ORDER BY m.Rbr, m.MagStavrID;
