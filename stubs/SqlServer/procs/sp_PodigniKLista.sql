-- Stand-in for SQL Server: procedure sp_PodigniKLista: an interest list's invoices (a-klistad).
SELECT * FROM KLista WHERE Broj = @Broj ORDER BY rowid;
