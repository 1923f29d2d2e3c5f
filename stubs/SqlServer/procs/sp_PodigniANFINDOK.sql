-- Stand-in for SQL Server: procedure sp_PodigniANFINDOK @Sifra_oe, @Sifra_dok, @Broj_Dok
-- (BazaFinDok.Smesti): the financial document with what is paid on it and its names.
SELECT f.*, '' AS ImePat FROM FinDok f
WHERE Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND Sifra_Dok = CAST(@Sifra_dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER);
