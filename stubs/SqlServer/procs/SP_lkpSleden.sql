-- Stand-in for SQL Server: procedure SP_lkpSleden @Sifra, @Tabela, @Nacin, @AlfaMoze and the
-- outputs @SlednaSifra, @SlednoIme, @SlednoIme2, @Greska; also every SP_lkpSleden_<T> that has
-- no file of its own (Kluc.vb, NarZapis.Nareden). Reads the view lkp_<@Tabela> (Sifra, Ime,
-- Ime2): the code nearest @Sifra in the direction @Nacin (Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before). Numeric codes are INT columns, so
-- '010' finds 10. @Greska is 0 when a code is found, 1 when none is.
-- Callers that take it as the return value (TugaSifra) get the same from RETURN_VALUE.
-- @Datum and @Sifra_OE are never sent to it: PrefDokVoObj sends them to the procedures it calls
-- next on the same command (sp_NoviPodgrupi, sp_KomintOdNePrateniDok).
SELECT COALESCE(n.Sifra, '') AS SlednaSifra, COALESCE(n.Ime, '') AS SlednoIme, COALESCE(n.Ime2, '') AS SlednoIme2,
       CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS Greska, CASE WHEN n.Sifra IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN (
    SELECT Sifra, Ime, Ime2 FROM [lkp_{@Tabela}]
    WHERE (@Nacin = 'Tocen' AND Sifra = @Sifra) OR (@Nacin = 'SledenEdnakov' AND Sifra >= @Sifra)
       OR (@Nacin = 'Sleden' AND Sifra > @Sifra) OR (@Nacin = 'Prethoden' AND Sifra < @Sifra)
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra END DESC, Sifra
    LIMIT 1) n;
