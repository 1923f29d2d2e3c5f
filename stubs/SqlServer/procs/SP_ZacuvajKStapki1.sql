-- Stand-in for SQL Server: procedure SP_ZacuvajKStapki1: one rate of an interest list's own, valid
-- from a date (a-kstapki1).
INSERT INTO KStapki1 VALUES (@BrQualerexLista, date(@Datum_Od), @God_Real_St);
