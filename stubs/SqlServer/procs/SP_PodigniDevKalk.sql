-- Stand-in for SQL Server: procedure SP_PodigniDevKalk @Sifra_oe, @Sifra_Dok, @Broj_Kalk
-- (BazaDevKalk.Smesti, a-devkalk): a stored foreign-currency calculation's header from DevKalk.
SELECT k.*, NULL AS VoGLK, NULL AS Sifra_OENar, NULL AS Sifra_Nar, NULL AS Broj_Nar
FROM DevKalk k WHERE k.Sifra_oe = @Sifra_oe AND k.Sifra_Dok = @Sifra_Dok AND k.Broj_kalk = @Broj_Kalk;
