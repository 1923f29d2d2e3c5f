-- Stand-in for SQL Server: procedure sp_PodigniRutiPlan @Sifra_Pat, @Datum_Od, @DenOdNedela: a
-- salesman's route plan for a weekday from a date (a-rutiplan, BazaRutiPlan): the key from the
-- first row (no row: a new plan), then its clients in order with name and address.
SELECT r.Sifra_Pat, r.Datum_Od, r.DenOdNedela, r.Rbr, r.Sifra_Kup, k.ImeKup, r.Sifra_Obj, '' AS ImeObj, k.Adresa
FROM RutiPlan r LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
WHERE r.Sifra_Pat = rtrim(@Sifra_Pat) AND date(r.Datum_Od) = date(@Datum_Od) AND r.DenOdNedela = rtrim(@DenOdNedela)
ORDER BY r.Rbr;
