-- Stand-in for SQL Server: procedure sp_BrisiKBanki @Sifra_Kup: the client's bank accounts go
-- (before a change writes them again, and with the client).
DELETE FROM KBanki WHERE Sifra_Kup = @Sifra_Kup;
