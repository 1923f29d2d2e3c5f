-- Stand-in for SQL Server: procedure SP_BrisiDevKalk (BazaDevKalk.ParamBrisi, a-devkalk): a foreign-
-- currency calculation's header removed from DevKalk.
DELETE FROM DevKalk WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_kalk = @Broj_Kalk;
