-- Stand-in for SQL Server: procedure sp_ZacuvajKomLimitDivArh, a division limit as it was saved
-- (@Kod V new, I changed, B deleted), with the time and the login.
INSERT INTO KomLimitDivArh (Sifra_Kup, Sifra_Div, Iznos, Kod, Datum, Korisnik)
VALUES (@Sifra_Kup, @Sifra_Div, @Iznos, @Kod, datetime('now', 'localtime'), @suser_sname);
