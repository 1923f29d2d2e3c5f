-- Stand-in for SQL Server: procedure sp_BrisiKStapki: deletes the interest rates of a date (a-kstapki).
DELETE FROM KStapki WHERE Datum_Od = date(@Datum_Od);
