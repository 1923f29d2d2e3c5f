-- Stand-in for SQL Server: procedure sp_BrisiDevNaimSt @Sifra_oe, @Sifra_Dok, @Broj_Kalk (BazaDevKalk.DodBrs,
-- a-devkalk: a calculation changed, before its rows are stored again, or deleted): the descriptions
-- under its customs tariff numbers go.
DELETE FROM DevNaimSt WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_Kalk = @Broj_Kalk;
