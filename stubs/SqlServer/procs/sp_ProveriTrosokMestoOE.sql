-- Stand-in for SQL Server: procedure sp_ProveriTrosokMestoOE, whether a cost centre belongs to a unit
-- (BazaTrosokMesto.DaliPostoiTrosokMesto): its code, no row when it does not.
SELECT Sifra_TrosM FROM TrosokMesto WHERE Sifra_TrosM = @Sifra_TrosM AND Sifra_OE = @Sifra_OE;
