-- Stand-in for SQL Server: procedure sp_PodigniKomLimitDiv, a client's credit limits per division
-- (BazaKomLimitDiv: the record and its rows; no row, no record).
SELECT l.Sifra_Kup, l.Sifra_Div, d.ImeDiv, l.Iznos
FROM KomLimitDiv l LEFT JOIN Divizii d ON d.Sifra_Div = l.Sifra_Div
WHERE l.Sifra_Kup = @Sifra_Kup ORDER BY l.Sifra_Div;
