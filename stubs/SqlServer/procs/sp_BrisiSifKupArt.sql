-- Stand-in for SQL Server: procedure sp_BrisiSifKupArt @Sifra_Kup (BazaAltSifArt, a-komart_altsif): the
-- client's codes, before they are written again; returns 0.
DELETE FROM SifKupArt WHERE Sifra_Kup = @Sifra_Kup;
