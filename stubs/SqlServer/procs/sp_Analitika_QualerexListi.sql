-- Stand-in for SQL Server: procedure sp_Analitika_QualerexListi @Datum_Kli_Od, @Datum_Kli_Do,
-- @Sifra_Kup, @Broj_Od, @Broj_Do (a-anal_kamlisti, IzvMater.AnalKListi): the interest lists of the
-- period, client and numbers, each with its invoices' total and interest (sp_PresmKamataKomb's
-- reckoning: days past due at the yearly rate in force on the due date).
SELECT d.Broj, date(d.Datum_Kli) AS Datum_Kli, d.Sifra_Kup, c.ImeKup, COUNT(l.Broj) AS BrojFakturi, IFNULL(SUM(l.Iznos), 0) AS Iznos,
    IFNULL(SUM(ROUND(l.Iznos * IFNULL((SELECT s.God_Real_St FROM KStapki s WHERE date(s.Datum_Od) <= date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days')
        ORDER BY s.Datum_Od DESC LIMIT 1), 0) / 100
        * MAX(0, CAST(julianday(date(l.Datum_Qualerex)) - julianday(date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days')) AS INTEGER)) / 365, 2)), 0) AS Kamata
FROM KListaD d LEFT JOIN KLista l ON l.Broj = d.Broj LEFT JOIN Komint c ON c.Sifra_Kup = d.Sifra_Kup
WHERE (@Datum_Kli_Od IS NULL OR date(d.Datum_Kli) >= date(@Datum_Kli_Od)) AND (@Datum_Kli_Do IS NULL OR date(d.Datum_Kli) <= date(@Datum_Kli_Do))
    AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@Broj_Od IS NULL OR d.Broj >= @Broj_Od) AND (@Broj_Do IS NULL OR d.Broj <= @Broj_Do)
GROUP BY d.Broj, d.Datum_Kli, d.Sifra_Kup, c.ImeKup ORDER BY d.Broj;
