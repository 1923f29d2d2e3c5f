-- Stand-in for SQL Server: procedure sp_BrisiRutiPlan @Sifra_Pat, @Datum_Od, @DenOdNedela: removes
-- a route plan's client rows before they are written again, or on delete (a-rutiplan).
DELETE FROM RutiPlan WHERE Sifra_Pat = rtrim(@Sifra_Pat) AND date(Datum_Od) = date(@Datum_Od) AND DenOdNedela = rtrim(@DenOdNedela);
