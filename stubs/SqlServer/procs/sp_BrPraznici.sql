-- Stand-in for SQL Server: procedure sp_BrPraznici @Datum_Od, @Datum_Do, @Brden OUTPUT
-- (UnvFunkcii: the holidays subtracted from the working days of a range). The stand-in keeps no
-- calendar of holidays (no table holds them, no screen of the menus writes one), so a range
-- holds none.
SELECT 0 AS Brden;
