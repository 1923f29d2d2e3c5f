-- Stand-in for SQL Server: procedure SP_IzmeniLayOut: a changed record (the values of SP_ZacuvajLayOut).
UPDATE LayOut SET Ime_Layout = @Ime_Layout, ParamLayout1 = @ParamLayout1, ParamLayout2 = @ParamLayout2 WHERE Sifra_LayOut = @Sifra_LayOut;
