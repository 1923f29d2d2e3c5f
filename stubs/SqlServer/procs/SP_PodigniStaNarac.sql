-- Stand-in for SQL Server: procedure SP_PodigniStaNarac, the items of one order by unit, type and
-- number (the columns BazaNaracki.DodeliStavkiOdReader reads), with the article's name and unit.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       '' AS ImeBoja, '' AS ImeVelic, '' AS NarLokac, IFNULL(k.Nom, '') AS BarKod, IFNULL(k.Alt_Sifra, '') AS Alt_Sifra,
       IFNULL(k.Nabavna, 0) AS NNabcena, 0 AS TekSostojba, 0 AS Marza_Gol, 0 AS Marza_Mal, IFNULL(k.DogCena, 0) AS DogCena
FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_oe AND n.Sifra_nar = @Sifra_nar AND n.Broj_nar = @Broj_nar
ORDER BY s.RBr, s.StaNarID;
SELECT 0 AS Greska;
