-- Stand-in for SQL Server: procedure sp_PodigniRabKalendar @Datum: a day of the working calendar
-- (a-rabkalendar, BazaRabKalendar); no row: a new day.
SELECT Datum, Sto FROM RabKalendar WHERE Datum = date(@Datum);
