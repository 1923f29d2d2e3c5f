-- Stand-in for SQL Server: procedure sp_PregledKrediti_Opsiren (a-pregledkredit, layout "opsiren"):
-- sp_PregledKrediti's loans with their description, monthly rate and last reminder.
SELECT k.Sifra_oe, k.Broj_kredit, k.Sifra_Kor, c.ImeKor, date(k.Datum_Kredit) AS Datum_Kredit, k.OpisKredit, k.ProcQualerex,
    k.VkupnaGlavnica + k.VkupnaKamata AS Vkupno,
    IFNULL((SELECT SUM(t.Dolzi - t.Pobaruva) FROM KreditTransakc t WHERE t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit), 0) AS Dolg,
    s.ImeStatusKredit, date(k.Datum_posl_opomena) AS Datum_posl_opomena, o.ImeTipOpomena
FROM Kredit k LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor LEFT JOIN KreditStatus s ON s.Status_Kredit = k.Status_kredit
    LEFT JOIN KreditTipOpomena o ON o.Tip_Opomena = k.Tip_posl_Opomena
WHERE (@Sifra_Oe IS NULL OR k.Sifra_oe = @Sifra_Oe) AND (@Sifra_Kor IS NULL OR k.Sifra_Kor = @Sifra_Kor)
    AND (@Nacin_Presm IS NULL OR k.Nacin_presm = CAST(@Nacin_Presm AS INTEGER))
    AND (@Status_kredit IS NULL OR ',' || REPLACE(@Status_kredit, ' ', '') || ',' LIKE '%,' || k.Status_kredit || ',%')
    AND (@DatumOd IS NULL OR date(k.Datum_Kredit) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(k.Datum_Kredit) <= date(@DatumDo))
    AND (@Tip_posl_Opomena IS NULL OR ',' || REPLACE(@Tip_posl_Opomena, ' ', '') || ',' LIKE '%,' || k.Tip_posl_Opomena || ',%')
ORDER BY k.Sifra_oe, k.Broj_kredit;
