-- Stand-in for SQL Server: procedure sp_BrisiKomSliki @Sifra_Kup (BazaKomint, a-komint with Konfig
-- slikakompodigni D: a client shown with a picture is saved or deleted): the client's picture goes
-- (a save stores the one the screen shows again).
DELETE FROM KomSliki WHERE Sifra_Kup = rtrim(@Sifra_Kup);
