-- Stand-in for SQL Server: procedure sp_BrisiKomLimitDiv, all of a client's division limits (a
-- change deletes them and writes the grid again).
DELETE FROM KomLimitDiv WHERE Sifra_Kup = @Sifra_Kup;
