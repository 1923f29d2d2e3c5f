-- Stand-in for SQL Server: procedure sp_ZacuvajKreditOpomena: a new reminder of a loan
-- (a-opomenakredit); the loan keeps the date and type of its last reminder.
INSERT INTO KreditOpomena VALUES (CAST(@Sifra_oe AS INTEGER), @Broj_kredit, @Broj_Opomena, @Datum_Opomena,
    CAST(NULLIF(@Tip_Opomena, '') AS INTEGER), @Kratok_Opis_Opomena, @OpisOpomena);
UPDATE Kredit SET Datum_posl_opomena = @Datum_Opomena, Tip_posl_Opomena = CAST(NULLIF(@Tip_Opomena, '') AS INTEGER)
WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = @Broj_kredit
    AND IFNULL(date(Datum_posl_opomena), '') <= date(@Datum_Opomena);
