-- Stand-in for SQL Server: procedure sp_DajZbStavOdMagStavr @DokrID (MaskDokr.ZemiOdMagStavr, a-matdok
-- with Konfig MagSt_so_tipd naming the type: a stored document without items reopened; also the
-- currency invoices, calculations and stock-taking lists): the document's warehouse items
-- (MagStavr) summed per article, colour and size (the lot's BBBB/VVVV parts, none here).
SELECT Sifra_Art, SUM(Kolic) AS Kolic, '' AS Sifra_Boja, '' AS Sifra_Velic
FROM MagStavr WHERE DokrID = @DokrID
GROUP BY Sifra_Art ORDER BY MIN(Rbr);
