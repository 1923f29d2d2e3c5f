-- Stand-in for SQL Server: procedure sp_PodigniAnFinDokSoID @AnID (BazaFinDok.PodigniSoID): the
-- key of a financial document by its AnID.
SELECT Sifra_OE AS Sifra_Oe, Sifra_Dok, Broj_Dok FROM ANFINDOK WHERE AnID = @AnID;
