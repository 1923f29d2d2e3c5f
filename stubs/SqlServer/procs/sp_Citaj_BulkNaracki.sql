-- Stand-in for SQL Server: procedure sp_Citaj_BulkNaracki @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiNaracki): a register's order file WNara*.txt into
-- the session's ##TmpNarac (the program drops it after each file); one row an ordered article:
-- unit, order number, day, article, quantity and its description (Opis1), e.g.
-- 63,7,2027-04-12,001001,5,brasno. A file without the description fails here and the program
-- loads it through sp_Citaj_BulkNaracki_BezOpis. The program stores each order (Naracki).
DROP TABLE IF EXISTS temp.[##TmpNarac];
CREATE TEMP TABLE [##TmpNarac] (Sifra_OE INT, Broj_Nar INT, Datum_Nar DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4), Opis1 NVARCHAR(100));
BULK INSERT [##TmpNarac] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
