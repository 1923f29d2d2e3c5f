-- Stand-in for SQL Server: procedure SP_IzmeniRabKalendar, a stored day's new mark (a-rabkalendar).
UPDATE RabKalendar SET Sto = @Sto WHERE Datum = date(@Datum);
