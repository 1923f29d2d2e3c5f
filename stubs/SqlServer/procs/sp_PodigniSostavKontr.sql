-- Stand-in for SQL Server: procedure sp_PodigniSostavKontr, one recipe (article and recipe code) of
-- a-recepturi: BazaSostavKontr.Smesti reads the key, Za_Kolku and Datum_Sostav of the first row,
-- PodigniDodatno each material with its name and unit from KatArt. No rows: a new recipe.
SELECT s.Sifra_Art, s.KontrSer, s.Za_Kolku, s.Datum_Sostav, s.Sifra_Sur, k.ImeArt AS Imesur, k.EdMera AS EdMeraSur,
    s.Ima_Kolic, s.VodeckiArtikal
FROM SostavKontr s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
WHERE s.Sifra_Art = @Sifra_Art AND s.KontrSer = @KontrSer ORDER BY s.rowid;
