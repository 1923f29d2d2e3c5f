-- Stand-in for SQL Server: procedure sp_list_rabkalendar (a-rabkalendar's review,
-- IzvEdnost.PreglRabKalendar): the days of the working calendar with their marks.
SELECT Datum, Sto FROM RabKalendar ORDER BY Datum;
