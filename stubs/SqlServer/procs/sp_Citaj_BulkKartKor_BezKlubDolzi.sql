-- Stand-in for SQL Server: procedure sp_Citaj_BulkKartKor_BezKlubDolzi @BulkFile,
-- @BulkFieldTerminator, @BulkRowTerminator: as sp_Citaj_BulkKartKor, for files without the
-- club's part (the last column).
DROP TABLE IF EXISTS temp.[##TmpKartKorProm];
CREATE TEMP TABLE [##TmpKartKorProm] (Sifra_Mark INT, Sifra_OE INT, Broj_Ska INT, Sifra_Kor NVARCHAR(20), Sifra_Nac INT, Datum_Ska DATETIME,
    Dolzi DECIMAL(18,2), Pobaruva DECIMAL(18,2), FraUpl NCHAR(1));
BULK INSERT [##TmpKartKorProm] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
