-- Stand-in for SQL Server: procedure sp_PregledSostavGSostav (IzvMatic.Sostav, a-pr_sostav under
-- a-kafana): the stored bills of material (Sostav) of the finished articles in the range, each
-- material with its quantity for Za_Kolku of the article, its price (the stored one; with
-- @PrikTekCena 'D' the article's current purchase price from the catalogue) and value. Named only:
-- @Sifra_OE (the unit whose prices the report takes: the bills of material and the catalogue's prices
-- here are the same for every unit).
SELECT s.Sifra_Art, g.ImeArt, g.EdMera, s.Za_Kolku, s.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera AS EdMeraSur, s.Ima_Kolic,
       CASE WHEN @PrikTekCena = 'D' THEN k.Nabavna ELSE s.Cena END AS Cena,
       ROUND(s.Ima_Kolic * CASE WHEN @PrikTekCena = 'D' THEN k.Nabavna ELSE s.Cena END, 4) AS Vrednost
FROM Sostav s JOIN KatArt g ON g.Sifra_Art = s.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
WHERE (@Artikal_Od IS NULL OR s.Sifra_Art >= @Artikal_Od) AND (@Artikal_Do IS NULL OR s.Sifra_Art <= @Artikal_Do)
  AND (@Surovina_Od IS NULL OR s.Sifra_Sur >= @Surovina_Od) AND (@Surovina_Do IS NULL OR s.Sifra_Sur <= @Surovina_Do)
ORDER BY s.Sifra_Art, s.rowid;
