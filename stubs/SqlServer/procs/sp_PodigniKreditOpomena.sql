-- Stand-in for SQL Server: procedure sp_PodigniKreditOpomena: one reminder of a loan by its number
-- (a-opomenakredit, BazaKreditOpomena).
SELECT * FROM KreditOpomena WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER)
    AND Broj_Opomena = CAST(@Broj_Opomena AS INTEGER);
