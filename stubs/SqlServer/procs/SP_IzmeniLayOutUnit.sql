-- Stand-in for SQL Server: procedure SP_IzmeniLayOutUnit: a changed record (the values of SP_ZacuvajLayOutUnit).
UPDATE LayOutUnit SET Ime_LayoutUnit = @Ime_LayoutUnit, ParamLayoutUnit1 = @ParamLayoutUnit1, ParamLayoutUnit2 = @ParamLayoutUnit2 WHERE Sifra_LayOutUnit = @Sifra_LayOutUnit;
