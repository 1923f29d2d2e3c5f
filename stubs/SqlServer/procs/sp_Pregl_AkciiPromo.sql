-- Stand-in for SQL Server: procedure sp_Pregl_AkciiPromo, the review of defined promotions
-- (a-pregl_akcii, IzvMater.PregAkciiPromo): each promotion with its articles, of one promotion
-- and/or one package article when given.
SELECT a.Ozn_Akcija, a.Opis_Akcija, a.Aktivna, a.Datum_Poc, a.Datum_Kr, s.Sifra_Art_Osnoven, o.ImeArt AS ImeArtOsn,
    s.Sifra_Art_Paket, p.ImeArt AS ImeArtPak, s.Kolicina, s.Cena, s.Rabat
FROM AkciiPromo a JOIN AkciiPromoSta s ON s.Ozn_Akcija = a.Ozn_Akcija
    LEFT JOIN KatArt o ON o.Sifra_Art = s.Sifra_Art_Osnoven LEFT JOIN KatArt p ON p.Sifra_Art = s.Sifra_Art_Paket
WHERE (@Ozn_Akcija IS NULL OR a.Ozn_Akcija = rtrim(@Ozn_Akcija))
    AND (@Sifra_Art_Paket IS NULL OR s.Sifra_Art_Paket = rtrim(@Sifra_Art_Paket))
ORDER BY a.Ozn_Akcija, s.Sifra_Art_Osnoven;
