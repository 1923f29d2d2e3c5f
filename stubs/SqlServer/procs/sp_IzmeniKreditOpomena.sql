-- Stand-in for SQL Server: procedure sp_IzmeniKreditOpomena: changes a reminder of a loan
-- (a-opomenakredit).
UPDATE KreditOpomena SET Datum_Opomena = @Datum_Opomena, Tip_Opomena = CAST(NULLIF(@Tip_Opomena, '') AS INTEGER),
    Kratok_Opis_Opomena = @Kratok_Opis_Opomena, OpisOpomena = @OpisOpomena
WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = @Broj_kredit AND Broj_Opomena = @Broj_Opomena;
