-- Stand-in for SQL Server: procedure sp_ZacuvajDevNaimSt @Sifra_oe, @Sifra_Dok, @Broj_Kalk, @CarBroj,
-- @Opis, @Iznos (BazaDevKalk, a-devkalk saved: each description under a customs tariff number):
-- stores it under the calculation and that number.
INSERT INTO DevNaimSt (Sifra_oe, Sifra_Dok, Broj_Kalk, CarBroj, Opis, Iznos)
VALUES (@Sifra_oe, @Sifra_Dok, @Broj_Kalk, @CarBroj, @Opis, @Iznos);
