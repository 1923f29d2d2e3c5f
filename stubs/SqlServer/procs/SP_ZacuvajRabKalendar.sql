-- Stand-in for SQL Server: procedure SP_ZacuvajRabKalendar, a new day of the working calendar with its
-- mark (a-rabkalendar).
INSERT INTO RabKalendar (Datum, Sto) VALUES (date(@Datum), @Sto);
