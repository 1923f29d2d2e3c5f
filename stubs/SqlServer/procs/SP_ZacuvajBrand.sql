-- Stand-in for SQL Server: procedure SP_ZacuvajBrand (BazaBrand.ParamOpst, a-drgpodel): a new brand
-- with its group of brands, least sum and share.
INSERT INTO DrgPodel (Sifra_Drg, Ime, Sifra_drg1, MinSuma, Uces) VALUES (@Sifra_Brand, @Ime_Brand, @Sifra_ZBrand, @MinSuma, @Uces);
