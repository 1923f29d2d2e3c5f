-- Stand-in for SQL Server: procedure sp_Citaj_BulkProdSoKontr @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiProdKontrSer): a register's file of sales by serial
-- number WGB*.txt into TmpProdKontrSer, emptied first; one row a sale: market, day, article, the two
-- serial numbers, price, quantity, e.g. 63,04/16/2027,001002,SN63-1,,63,1. The program replaces
-- the market's stored days of the file in ProdKontrSer with its rows.
DELETE FROM TmpProdKontrSer;
BULK INSERT TmpProdKontrSer FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
