-- Stand-in for SQL Server: procedure SP_ZacuvajLayOutUnit (BazaLayOutUnit.ParamOpst, a-layoutunit): a new record with
-- its name and two parameters.
INSERT INTO LayOutUnit (Sifra_LayOutUnit, Ime_LayoutUnit, ParamLayoutUnit1, ParamLayoutUnit2) VALUES (@Sifra_LayOutUnit, @Ime_LayoutUnit, @ParamLayoutUnit1, @ParamLayoutUnit2);
