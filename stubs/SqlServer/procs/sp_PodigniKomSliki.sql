-- Stand-in for SQL Server: procedure sp_PodigniKomSliki @Sifra_Kup (BazaKomint, a-komint with Konfig
-- slikakompodigni D): the client's picture; no row for a client without one.
SELECT SlikaKom FROM KomSliki WHERE Sifra_Kup = rtrim(@Sifra_Kup);
