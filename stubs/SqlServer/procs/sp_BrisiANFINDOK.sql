-- Stand-in for SQL Server: procedure sp_BrisiANFINDOK @Sifra_OE, @Sifra_Dok, @Broj_Dok
-- (BazaFinDok.ParamBrisi): the financial document goes, and its settlements on either side.
DELETE FROM Zatv WHERE AnId1 IN (SELECT AnID FROM ANFINDOK WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER))
   OR AnId2 IN (SELECT AnID FROM ANFINDOK WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER));
DELETE FROM ANFINDOK WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER);
