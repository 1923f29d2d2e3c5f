-- Stand-in for SQL Server: procedure SP_IzmeniBrand: a changed brand (the values of SP_ZacuvajBrand).
UPDATE DrgPodel SET Ime = @Ime_Brand, Sifra_drg1 = @Sifra_ZBrand, MinSuma = @MinSuma, Uces = @Uces WHERE Sifra_Drg = @Sifra_Brand;
