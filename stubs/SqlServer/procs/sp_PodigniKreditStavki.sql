-- Stand-in for SQL Server: procedure sp_PodigniKreditStavki: the articles bought on a loan (a-kredit) with their names.
SELECT s.*, a.ImeArt FROM KreditStavki s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND s.Broj_kredit = CAST(@Broj_kredit AS INTEGER) ORDER BY s.Rbr_KredArt;
