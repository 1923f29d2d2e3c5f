-- Stand-in for SQL Server: procedure sp_GenerirajNizaDatumi @Datum_Od, @Datum_Do, the days of the
-- period one a row (the dates subreport of the daily financial report a-dfi, IzvFin.DnFiskIzv, so
-- that days without documents show too); no rows when a date is missing.
WITH RECURSIVE Denovi(Datum) AS (
    SELECT date(@Datum_Od) WHERE @Datum_Od IS NOT NULL AND @Datum_Do IS NOT NULL
    UNION ALL SELECT date(Datum, '+1 day') FROM Denovi WHERE Datum < date(@Datum_Do))
SELECT Datum || ' 00:00:00' AS Datum FROM Denovi;
