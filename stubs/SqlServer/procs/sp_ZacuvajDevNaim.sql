-- Stand-in for SQL Server: procedure sp_ZacuvajDevNaim @Sifra_oe, @Sifra_Dok, @Broj_Kalk, @CarBroj,
-- @Danok1, @Danok2 (BazaDevKalk, a-devkalk saved: each row of the customs tariff numbers' grid):
-- stores it under the calculation.
INSERT INTO DevNaim (Sifra_oe, Sifra_Dok, Broj_Kalk, CarBroj, Danok1, Danok2)
VALUES (@Sifra_oe, @Sifra_Dok, @Broj_Kalk, @CarBroj, @Danok1, @Danok2);
