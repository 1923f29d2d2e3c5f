-- Stand-in for SQL Server: procedure sp_KreditiSpecifikacija (a-specifkredit, IzvEdnost.SpecifKredit):
-- per holder the loans opened in the period, their total, what is paid and what is still owed.
SELECT k.Sifra_Kor, c.ImeKor, COUNT(*) AS BrojKrediti, SUM(k.VkupnaGlavnica + k.VkupnaKamata) AS Vkupno,
    SUM(IFNULL((SELECT SUM(t.Pobaruva) FROM KreditTransakc t WHERE t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit), 0)) AS Plateno,
    SUM(IFNULL((SELECT SUM(t.Dolzi - t.Pobaruva) FROM KreditTransakc t WHERE t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit), 0)) AS Dolg
FROM Kredit k LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
WHERE (@Sifra_Oe IS NULL OR k.Sifra_oe = @Sifra_Oe) AND (@Sifra_Kor IS NULL OR k.Sifra_Kor = @Sifra_Kor)
    AND date(k.Datum_Kredit) BETWEEN date(@DatumOd) AND date(@DatumDo)
    AND (@Nacin_Presm IS NULL OR k.Nacin_presm = CAST(@Nacin_Presm AS INTEGER))
    AND (@Status_kredit IS NULL OR ',' || REPLACE(@Status_kredit, ' ', '') || ',' LIKE '%,' || k.Status_kredit || ',%')
    AND (@Tip_posl_Opomena IS NULL OR ',' || REPLACE(@Tip_posl_Opomena, ' ', '') || ',' LIKE '%,' || k.Tip_posl_Opomena || ',%')
GROUP BY k.Sifra_Kor, c.ImeKor ORDER BY k.Sifra_Kor;
