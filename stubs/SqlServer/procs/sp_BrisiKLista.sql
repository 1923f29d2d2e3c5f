-- Stand-in for SQL Server: procedure sp_BrisiKLista: removes an interest list's invoices (a-klistad,
-- before they are written again).
DELETE FROM KLista WHERE Broj = @Broj;
