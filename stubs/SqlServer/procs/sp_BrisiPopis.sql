-- Stand-in for SQL Server: procedure sp_BrisiPopis @Sifra_OE, @Datum, removes a stock count and its sheets.
DELETE FROM LPopis WHERE IDPopis IN (SELECT IDPopis FROM Popis WHERE Sifra_Oe = @Sifra_OE AND date(Datum) = date(@Datum));
DELETE FROM Popis WHERE Sifra_Oe = @Sifra_OE AND date(Datum) = date(@Datum);
