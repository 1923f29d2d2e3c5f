-- Stand-in for SQL Server: procedure sp_Citaj_BulkPromet @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiVoProdazba): a register's sales file WProm*.txt,
-- on the server's side, into TmpProd, emptied first; one row a market, article, register, day
-- (MM/dd/yyyy, as PRODAZBA keeps it), posting day, price, quantity and quantity posted, e.g.
-- 62,001002,1,03/15/2027,03/15/2027,63,2,0. The program then merges TmpProd into PRODAZBA.
DELETE FROM TmpProd;
BULK INSERT TmpProd FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
