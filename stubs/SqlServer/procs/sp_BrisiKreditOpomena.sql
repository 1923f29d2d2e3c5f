-- Stand-in for SQL Server: procedure sp_BrisiKreditOpomena: deletes a reminder of a loan
-- (a-opomenakredit).
DELETE FROM KreditOpomena WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = @Broj_kredit AND Broj_Opomena = @Broj_Opomena;
