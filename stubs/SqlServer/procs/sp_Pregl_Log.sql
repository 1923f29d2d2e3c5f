-- Stand-in for SQL Server: procedure sp_Pregl_Log @ImeLog, @Koga, @DoKoga: the events of a log
-- between two days (report crPregledLog), a NULL name or date for all.
SELECT ImeLog, Korisnik, Koga, Izvor, Tekst, Kod, Tip FROM OpstLog
WHERE (@ImeLog IS NULL OR ImeLog = @ImeLog) AND (@Koga IS NULL OR date(Koga) >= date(@Koga)) AND (@DoKoga IS NULL OR date(Koga) <= date(@DoKoga))
ORDER BY Koga, rowid;
