-- Stand-in for SQL Server: procedure sp_Citaj_BulkFisk_Vio @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator: as sp_Citaj_BulkFisk, for the installation VIOLA (Konfig): after the lines
-- the taxes 1 and 2, the turnover, the cash handed over, at the start, left in the register and
-- other outgoings.
DROP TABLE IF EXISTS temp.[##TmpFisk];
CREATE TEMP TABLE [##TmpFisk] (Sifra_OE INT, Datum_Dok DATETIME, BrKasa INT, Tar1 DECIMAL(18,2), Tar2 DECIMAL(18,2), Tar0 DECIMAL(18,2),
    Gotovina DECIMAL(18,2), Cek DECIMAL(18,2), Kredit DECIMAL(18,2), Br_Smetki INT, Linii INT, Danok1 DECIMAL(18,2), Danok2 DECIMAL(18,2),
    Promet DECIMAL(18,2), Predadeno DECIMAL(18,2), Pocetno DECIMAL(18,2), Ostaveno DECIMAL(18,2), DrugIzlez DECIMAL(18,2));
BULK INSERT [##TmpFisk] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
