-- Stand-in for SQL Server: procedure SP_ZacuvajZbirenBrand (BazaZbBrand.ParamOpst, a-drgpodel1): a new
-- group of brands with its name.
INSERT INTO DrgPodel1 (Sifra_Drg1, Ime_drg1) VALUES (@Sifra_ZBrand, @Ime_Brand);
