-- Stand-in for SQL Server: procedure sp_Citaj_BulkFisk @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiFiskPromet): a fiscal printer's day file WFisk*.txt
-- into the session's ##TmpFisk (dropped by the program after each file); one row a unit, day and
-- register: the turnover at rates 1, 2 and 0, paid in cash, by cheque and on credit, the receipts
-- and lines, e.g. 63,2027-04-14,1,1180,105,0,1000,85,200,12,30. The program stores it in FiskProm.
DROP TABLE IF EXISTS temp.[##TmpFisk];
CREATE TEMP TABLE [##TmpFisk] (Sifra_OE INT, Datum_Dok DATETIME, BrKasa INT, Tar1 DECIMAL(18,2), Tar2 DECIMAL(18,2), Tar0 DECIMAL(18,2),
    Gotovina DECIMAL(18,2), Cek DECIMAL(18,2), Kredit DECIMAL(18,2), Br_Smetki INT, Linii INT);
BULK INSERT [##TmpFisk] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
