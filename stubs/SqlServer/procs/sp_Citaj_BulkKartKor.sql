-- Stand-in for SQL Server: procedure sp_Citaj_BulkKartKor @BulkFile, @BulkFieldTerminator,
-- @BulkRowTerminator (a-raskn, ObrRasknKasa.ZemiKartKorProm): a register's card holders' file
-- WKart*.txt into the session's ##TmpKartKorProm (the program drops it before each file); one row
-- an entry: market, unit, number, holder, way of payment, day, owed, paid, F/U and the club's
-- part, e.g. 63,63,6301,63000001,1,2027-04-15,450,0,F,45. A file without the club's part fails
-- here and the program loads it through sp_Citaj_BulkKartKor_BezKlubDolzi. The program stores
-- the new entries of known holders in KartProm.
DROP TABLE IF EXISTS temp.[##TmpKartKorProm];
CREATE TEMP TABLE [##TmpKartKorProm] (Sifra_Mark INT, Sifra_OE INT, Broj_Ska INT, Sifra_Kor NVARCHAR(20), Sifra_Nac INT, Datum_Ska DATETIME,
    Dolzi DECIMAL(18,2), Pobaruva DECIMAL(18,2), FraUpl NCHAR(1), KlubDolzi DECIMAL(18,2));
BULK INSERT [##TmpKartKorProm] FROM @BulkFile WITH (FIELDTERMINATOR = @BulkFieldTerminator, ROWTERMINATOR = @BulkRowTerminator);
