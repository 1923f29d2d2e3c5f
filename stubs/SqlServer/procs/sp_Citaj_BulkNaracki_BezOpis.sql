-- Stand-in for SQL Server: procedure sp_Citaj_BulkNaracki_BezOpis @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator: as sp_Citaj_BulkNaracki, for order files without the description: unit,
-- order number, day, article, quantity.
-- @SifOE and @BrojNar are the parameters of the program's own SELECT on ##TmpNarac that follows
-- (the same command object), never sent to this procedure.
DROP TABLE IF EXISTS temp.[##TmpNarac];
CREATE TEMP TABLE [##TmpNarac] (Sifra_OE INT, Broj_Nar INT, Datum_Nar DATETIME, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4));
BULK INSERT [##TmpNarac] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
