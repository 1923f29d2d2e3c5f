-- Stand-in for SQL Server: procedure sp_DajKaraktZaDrugo7 @Sifra_7, @Sifra_Art (MaskArt, a-katart: an
-- article shown, or its seventh mark chosen): the characteristics the seventh mark's type has
-- (TipKarakt), each with its name (Karakterist) and the article's value of it (KatKarakt, empty
-- when it has none), in code order.
SELECT t.Sifra_Karakt, IFNULL(c.ImeKarakt, '') AS ImeKarakt, IFNULL(k.Karakt, '') AS Karakt
FROM TipKarakt t
LEFT JOIN Karakterist c ON c.Sifra_Karakt = t.Sifra_Karakt
LEFT JOIN KatKarakt k ON k.Sifra_Art = @Sifra_Art AND k.Sifra_Karakt = t.Sifra_Karakt
WHERE t.Sifra_7 = @Sifra_7
ORDER BY t.Sifra_Karakt;
