-- Stand-in for SQL Server: procedure SP_PodigniStaNarac, the items of one order by unit, type and
-- number (the columns BazaNaracki.DodeliStavkiOdReader reads), with the article's name and unit,
-- its stock in the order's unit (TekSostojba: receipts less issues of the stored items, which
-- MaskNarStavMul weighs into the average cost) and its subgroup's wholesale and retail margins; in
-- the order Konfig PodigPodrStaNar asks (@Podred, as the draft prints' @Podr): A by the article's
-- name, K by its code, L by its location; without it by the items' order.
SELECT s.*, k.ImeArt AS ImeArt, k.EdMera AS SEdMera, IFNULL(k.SMatUsl, 'M') AS SMatUsl, IFNULL(k.Tezina, 0) AS Tezina,
       '' AS ImeBoja, '' AS ImeVelic, '' AS NarLokac, IFNULL(k.Nom, '') AS BarKod, IFNULL(k.Alt_Sifra, '') AS Alt_Sifra,
       IFNULL(k.Nabavna, 0) AS NNabcena,
       (SELECT IFNULL(SUM(CASE WHEN z.VlIzl = 'V' THEN z.Kolic ELSE -z.Kolic END), 0) FROM Stavr z
        WHERE z.Sifra_OE = n.Sifra_oe AND z.Sifra_Art = s.Sifra_Art) AS TekSostojba,
       IFNULL(p.Marza_Gol, 0) AS Marza_Gol, IFNULL(p.Marza_Mal, 0) AS Marza_Mal, IFNULL(k.DogCena, 0) AS DogCena
FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
     LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE n.Sifra_oe = @Sifra_oe AND n.Sifra_nar = @Sifra_nar AND n.Broj_nar = @Broj_nar
ORDER BY CASE @Podred WHEN 'A' THEN k.ImeArt WHEN 'K' THEN s.Sifra_Art WHEN 'L' THEN IFNULL(k.Lokacija, '') END, s.RBr, s.StaNarID;
SELECT 0 AS Greska;
