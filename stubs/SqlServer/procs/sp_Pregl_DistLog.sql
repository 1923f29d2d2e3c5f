-- Stand-in for SQL Server: procedure sp_Pregl_DistLog @ImeLog, @Datum_Od, @Datum_Do: the logs and
-- the days that have events (a-log's list), a NULL name or date for all.
SELECT ImeLog, date(Koga) AS Koga FROM OpstLog
WHERE (@ImeLog IS NULL OR ImeLog = @ImeLog) AND (@Datum_Od IS NULL OR date(Koga) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(Koga) <= date(@Datum_Do))
GROUP BY ImeLog, date(Koga) ORDER BY date(Koga), ImeLog;
