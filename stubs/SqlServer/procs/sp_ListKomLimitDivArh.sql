-- Stand-in for SQL Server: procedure sp_ListKomLimitDivArh, the changes of the division limits
-- (a-preglkomlimitdivarh), of one client when given, newest last.
SELECT a.Sifra_Kup, k.ImeKup, a.Sifra_Div, d.ImeDiv, a.Iznos, a.Kod, a.Datum, a.Korisnik
FROM KomLimitDivArh a LEFT JOIN Komint k ON k.Sifra_Kup = a.Sifra_Kup LEFT JOIN Divizii d ON d.Sifra_Div = a.Sifra_Div
WHERE (@Sifra_kup IS NULL OR a.Sifra_Kup = @Sifra_kup)
ORDER BY a.Sifra_Kup, a.Datum, a.Sifra_Div;
