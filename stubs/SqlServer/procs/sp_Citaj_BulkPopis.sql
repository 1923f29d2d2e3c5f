-- Stand-in for SQL Server: procedure sp_Citaj_BulkPopis @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiPopis): a register's count file WPopi*.txt, on
-- the server's side, into TmpLPopM, emptied first; one row a counted article: unit, sheet, day,
-- article, quantity, e.g. 63,2,2027-04-10,001002,4. The program stores its new sheets in LPopis.
DELETE FROM TmpLPopM;
BULK INSERT TmpLPopM FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
