-- Stand-in for SQL Server: procedure sp_NajdiNarednaKreditOpomena @Sifra_Oe, @Broj_Kredit, @Rbr OUTPUT:
-- the loan's highest reminder number (a-opomenakredit proposes the next one).
SELECT IFNULL(MAX(Broj_Opomena), 0) AS Rbr FROM KreditOpomena
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Broj_kredit = CAST(@Broj_Kredit AS INTEGER);
