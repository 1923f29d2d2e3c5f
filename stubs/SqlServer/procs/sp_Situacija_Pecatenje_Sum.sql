-- Stand-in for SQL Server: procedure sp_Situacija_Pecatenje_Sum (a-pec-situacija, IzvMater.PecSituacija): a
-- project's situation's total without and with VAT and its date (ProektSituacija / ProektSituacijaSta);
-- answers @Iznos_So_DDV and @Datum_Situacija, and the same row for the report's sum part.
SELECT SUM(s.Kolic * s.Cena) AS Iznos, SUM(s.Kolic * s.Cena * s.POsn / 100.0) AS DDV,
       SUM(s.Kolic * s.Cena * (1 + s.POsn / 100.0)) AS Iznos_So_DDV, MAX(z.Datum_Situacija) AS Datum_Situacija
FROM ProektSituacijaSta s
JOIN ProektSituacija z ON z.Broj_Proekt = s.Broj_Proekt AND z.Broj_Situacija = s.Broj_Situacija
WHERE CAST(s.Broj_Proekt AS INTEGER) = CAST(@Broj_Proekt AS INTEGER) AND s.Broj_Situacija = CAST(@Broj_Situacija AS INTEGER);
