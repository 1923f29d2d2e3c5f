-- Stand-in for SQL Server: procedure sp_BrisiDevStavk (BazaDevKalk.DodBrs, a-devkalk): the items of
-- a foreign-currency calculation removed from DevStavk before they are stored anew or deleted.
DELETE FROM DevStavk WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_kalk = @Broj_Kalk;
