-- Stand-in for SQL Server: procedure sp_Karakteristiki_Artikli (a-zprerab's processing record,
-- MaskZapPrerab: whether an article has characteristics to measure and NorrelorKarakterist's table of
-- them): the characteristics the catalogue gives article @Sifra_Art (KatKarakt) with their name, short
-- mark and default value (Karakterist), by code.
SELECT c.Sifra_Karakt, k.ImeKarakt, k.SkrOzn, IFNULL(k.DefVredn, 0) AS DefVredn
FROM KatKarakt c JOIN Karakterist k ON k.Sifra_Karakt = c.Sifra_Karakt
WHERE c.Sifra_Art = @Sifra_Art
ORDER BY c.Sifra_Karakt;
