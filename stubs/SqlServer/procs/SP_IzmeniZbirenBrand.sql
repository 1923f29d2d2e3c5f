-- Stand-in for SQL Server: procedure SP_IzmeniZbirenBrand: a changed group of brands (the values of
-- SP_ZacuvajZbirenBrand).
UPDATE DrgPodel1 SET Ime_drg1 = @Ime_Brand WHERE Sifra_Drg1 = @Sifra_ZBrand;
