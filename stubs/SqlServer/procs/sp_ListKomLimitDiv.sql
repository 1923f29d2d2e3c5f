-- Stand-in for SQL Server: procedure sp_ListKomLimitDiv, the clients' credit limits by division
-- (a-preglkomlimitdiv), for one client and one division when given, with the client's whole limit.
SELECT l.Sifra_Kup, k.ImeKup, k.Limit_Dolzi, l.Sifra_Div, d.ImeDiv, l.Iznos
FROM KomLimitDiv l JOIN Komint k ON k.Sifra_Kup = l.Sifra_Kup LEFT JOIN Divizii d ON d.Sifra_Div = l.Sifra_Div
WHERE (@Sifra_kup IS NULL OR l.Sifra_Kup = @Sifra_kup) AND (@Sifra_Div IS NULL OR l.Sifra_Div = @Sifra_Div)
ORDER BY l.Sifra_Kup, l.Sifra_Div;
