-- Stand-in for SQL Server: procedure sp_PodigniLayOut @Sifra_LayOut (BazaLayOut.ParamPodigni): the stored
-- record; no row when the code is not stored.
SELECT * FROM LayOut WHERE Sifra_LayOut = @Sifra_LayOut;
