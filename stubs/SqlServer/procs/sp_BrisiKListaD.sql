-- Stand-in for SQL Server: procedure sp_BrisiKListaD: deletes an interest list's header (a-klistad).
DELETE FROM KListaD WHERE Broj = @Broj;
