-- Stand-in for SQL Server: procedure SP_BrisiLayOut @Sifra_LayOut, a layout deleted (a-layout,
-- BazaLayOut.ParamBrisi).
DELETE FROM LayOut WHERE Sifra_LayOut = @Sifra_LayOut;
