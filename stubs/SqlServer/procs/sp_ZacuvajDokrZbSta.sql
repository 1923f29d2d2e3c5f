-- Stand-in for SQL Server: procedure sp_ZacuvajDokrZbSta @Sifra_OE, @Sifra_Dok, @Broj_Dok, @Rbr, @DokrID
-- (BazaDokrZb.ZacuvajStavki): one delivery note of a collective invoice; the note is marked with the
-- invoice (Dokr.DokrZbId).
INSERT INTO DokrZbSta (Sifra_OE, Sifra_Dok, Broj_Dok, Rbr, DokrID)
VALUES (CAST(@Sifra_OE AS INTEGER), CAST(@Sifra_Dok AS INTEGER), @Broj_Dok, @Rbr, @DokrID);
UPDATE Dokr SET DokrZbId = (SELECT DokrZbID FROM DokrZb WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER)
    AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok) WHERE DokrID = @DokrID;
