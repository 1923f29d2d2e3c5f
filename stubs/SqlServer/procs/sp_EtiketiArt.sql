-- Stand-in for SQL Server: procedure sp_EtiketiArt, one article's label (PodgPecLabeli, labels of
-- chosen articles, a-pec_lab_tekzal with "po izbor"): the catalog's code @Sifra_Art, barcode (Nom),
-- names, packing (ImaKomerc), tax rate, and its prices; Cena is the current price in unit @Sifra_OE
-- (its price change saved last, RazlCeni, else KatArt.Cena; with tax as the unit's OrgEd.CeniSoDanok
-- says), else the retail price or the last price of the article's items there, with tax (DanCena 'D').
SELECT a.Sifra_Art, IFNULL(a.Nom, '') AS Nom, a.ImeArt, IFNULL(a.ImeArt2, '') AS ImeArt2,
       IFNULL(NULLIF(a.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(t.ProcOsn, 0) AS ProcOsn,
       COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0), NULLIF(a.MalCena, 0),
                (SELECT COALESCE(NULLIF(s.DokCena, 0), s.Cena) FROM Stavr s WHERE s.Sifra_Art = a.Sifra_Art AND s.Sifra_OE = @Sifra_OE
                 ORDER BY s.Datum_Dok DESC, s.RBr DESC LIMIT 1), 0) AS Cena,
       CASE WHEN COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0)) IS NULL THEN 'D'
            ELSE IFNULL((SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = CAST(@Sifra_OE AS INTEGER)), 'D') END AS DanCena,
       IFNULL(a.DogCena, 0) AS DogCena, IFNULL(a.MalCena, 0) AS MalCena, IFNULL(a.GotCena, 0) AS GotCena,
       IFNULL(a.SpeCena, 0) AS SpeCena
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
LEFT JOIN RazlCeni rc ON rc.RDokID = (SELECT r.RDokID FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art
          ORDER BY r.RDokID DESC LIMIT 1)
WHERE a.Sifra_Art = @Sifra_Art;
