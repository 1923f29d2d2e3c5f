-- Stand-in for SQL Server: procedure sp_PregledKrediti_Rati (a-pregledkredit, layout "so rati"): the
-- loans of sp_PregledKrediti's filters, one row per instalment with its due date, what is paid of
-- it and what remains.
SELECT k.Sifra_oe, k.Broj_kredit, k.Sifra_Kor, c.ImeKor, t.Rbr_KreditTrans, date(t.Datum_Dosp) AS Datum_Dosp, t.Dolzi,
    IFNULL(t.Plateno_Dolzi, 0) AS Plateno, t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) AS Ostatok
FROM Kredit k JOIN KreditTransakc t ON t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit AND t.Dolzi <> 0
    LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
WHERE (@Sifra_Oe IS NULL OR k.Sifra_oe = @Sifra_Oe) AND (@Sifra_Kor IS NULL OR k.Sifra_Kor = @Sifra_Kor)
    AND (@Nacin_Presm IS NULL OR k.Nacin_presm = CAST(@Nacin_Presm AS INTEGER))
    AND (@Status_kredit IS NULL OR ',' || REPLACE(@Status_kredit, ' ', '') || ',' LIKE '%,' || k.Status_kredit || ',%')
    AND (@DatumOd IS NULL OR date(k.Datum_Kredit) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(k.Datum_Kredit) <= date(@DatumDo))
    AND (@Tip_posl_Opomena IS NULL OR ',' || REPLACE(@Tip_posl_Opomena, ' ', '') || ',' LIKE '%,' || k.Tip_posl_Opomena || ',%')
ORDER BY k.Sifra_oe, k.Broj_kredit, t.Rbr_KreditTrans;
