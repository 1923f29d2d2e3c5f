-- Stand-in for SQL Server: procedure sp_BrisiDokrZb @Sifra_OE, @Sifra_Dok, @Broj_Dok (a-otvzbfra,
-- BazaDokrZb.Brisi): deletes a collective invoice with its items; its delivery notes are free again.
UPDATE Dokr SET DokrZbId = NULL WHERE DokrID IN (SELECT DokrID FROM DokrZbSta WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER)
    AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok);
DELETE FROM DokrZbSta WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok;
DELETE FROM DokrZb WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok;
