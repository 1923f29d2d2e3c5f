-- Stand-in for SQL Server: procedure SP_PodigniDokr, the header of one material document by unit,
-- type and number (the columns BazaDokr.Smesti reads are those of Dokr).
SELECT * FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok
ORDER BY DokrID DESC LIMIT 1;
