-- Stand-in for SQL Server: procedure sp_BrisiDokrZbSta @Sifra_OE, @Sifra_Dok, @Broj_Dok (BazaDokrZb):
-- takes the delivery notes out of a collective invoice, so they can be invoiced again.
UPDATE Dokr SET DokrZbId = NULL WHERE DokrID IN (SELECT DokrID FROM DokrZbSta WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER)
    AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok);
DELETE FROM DokrZbSta WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok;
