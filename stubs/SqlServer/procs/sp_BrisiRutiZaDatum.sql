-- Stand-in for SQL Server: procedure sp_BrisiRutiZaDatum @Sifra_Pat, @Datum: removes a day's route
-- rows before they are written again, or on delete (a-rutizadatum).
DELETE FROM RutiZaDatum WHERE Sifra_Pat = rtrim(@Sifra_Pat) AND date(Datum) = date(@Datum);
