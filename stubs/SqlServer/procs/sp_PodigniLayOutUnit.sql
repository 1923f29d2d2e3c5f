-- Stand-in for SQL Server: procedure sp_PodigniLayOutUnit @Sifra_LayOutUnit (BazaLayOutUnit.ParamPodigni): the stored
-- record; no row when the code is not stored.
SELECT * FROM LayOutUnit WHERE (@Sifra_LayOutUnit IS NULL OR Sifra_LayOutUnit = @Sifra_LayOutUnit);
