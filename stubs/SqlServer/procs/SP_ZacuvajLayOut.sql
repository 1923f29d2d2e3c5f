-- Stand-in for SQL Server: procedure SP_ZacuvajLayOut (BazaLayOut.ParamOpst, a-layout): a new record with
-- its name and two parameters.
INSERT INTO LayOut (Sifra_LayOut, Ime_Layout, ParamLayout1, ParamLayout2) VALUES (@Sifra_LayOut, @Ime_Layout, @ParamLayout1, @ParamLayout2);
