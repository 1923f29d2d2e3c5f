-- Stand-in for SQL Server: procedure sp_ZacuvajKomSliki @Sifra_Kup, @SlikaKom, @ImeFile (BazaKomint,
-- a-komint with Konfig slikakompodigni D: the client saved with the picture its box shows): stores it.
INSERT INTO KomSliki (Sifra_Kup, SlikaKom, ImeFile) VALUES (rtrim(@Sifra_Kup), @SlikaKom, @ImeFile);
