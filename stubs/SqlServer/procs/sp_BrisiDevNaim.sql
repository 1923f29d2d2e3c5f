-- Stand-in for SQL Server: procedure sp_BrisiDevNaim @Sifra_oe, @Sifra_Dok, @Broj_Kalk (BazaDevKalk.DodBrs,
-- a-devkalk: a calculation changed, before its rows are stored again, or deleted): its customs
-- tariff numbers go.
DELETE FROM DevNaim WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_Kalk = @Broj_Kalk;
