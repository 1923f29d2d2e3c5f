-- Stand-in for SQL Server: procedure sp_ZacuvajRutiPlan, one client row of a salesman's route
-- plan for a weekday from a date (a-rutiplan).
INSERT INTO RutiPlan (Sifra_Pat, Datum_Od, DenOdNedela, Rbr, Sifra_Kup, Sifra_Obj)
VALUES (rtrim(@Sifra_Pat), date(@Datum_Od), rtrim(@DenOdNedela), CAST(@Rbr AS INTEGER), rtrim(@Sifra_Kup), @Sifra_Obj);
