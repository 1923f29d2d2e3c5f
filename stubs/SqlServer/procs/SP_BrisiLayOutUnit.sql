-- Stand-in for SQL Server: procedure SP_BrisiLayOutUnit @Sifra_LayOutUnit, a layout unit deleted
-- (a-layoutunit, BazaLayOutUnit.ParamBrisi).
DELETE FROM LayOutUnit WHERE Sifra_LayOutUnit = @Sifra_LayOutUnit;
