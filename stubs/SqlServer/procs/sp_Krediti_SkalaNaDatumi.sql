-- Stand-in for SQL Server: procedure sp_Krediti_SkalaNaDatumi (a-kreditskaladatum,
-- IzvEdnost.PreglKreditSkalaDatum): the unpaid instalments of loans opened up to @Datum_kredit_Do,
-- their days past due on @Datum_Presm and the step of the day scale @Skala ("30,60,") they fall
-- in (0 before they fall due, -1 above the scale's last step); of unit @Sifra_Oe or of the units of the
-- unit group @Koi_Oe (SGrOrg).
WITH RECURSIVE Sk(v, ostat) AS (
    SELECT NULL, REPLACE(IFNULL(@Skala, ''), ' ', '') || ','
    UNION ALL SELECT CAST(substr(ostat, 1, instr(ostat, ',') - 1) AS INTEGER), substr(ostat, instr(ostat, ',') + 1)
    FROM Sk WHERE instr(ostat, ',') > 0
), Rati AS (
    SELECT k.Sifra_oe, k.Broj_kredit, k.Sifra_Kor, c.ImeKor, t.Rbr_KreditTrans, date(t.Datum_Dosp) AS Datum_Dosp,
        CAST(julianday(date(@Datum_Presm)) - julianday(date(t.Datum_Dosp)) AS INTEGER) AS Denovi,
        t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) AS Neplateno
    FROM Kredit k JOIN KreditTransakc t ON t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit AND t.Dolzi <> 0
        LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
    WHERE t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) <> 0 AND date(k.Datum_Kredit) <= date(@Datum_kredit_Do)
        AND (@Sifra_Oe IS NULL OR k.Sifra_oe = @Sifra_Oe)
        AND (@Koi_Oe IS NULL OR k.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_Oe)) AND (@Sifra_Kor IS NULL OR k.Sifra_Kor = @Sifra_Kor)
        AND (@Broj_KreditOd IS NULL OR k.Broj_kredit >= @Broj_KreditOd) AND (@Broj_KreditDo IS NULL OR k.Broj_kredit <= @Broj_KreditDo)
        AND (@Nacin_Presm IS NULL OR k.Nacin_presm = CAST(@Nacin_Presm AS INTEGER))
        AND (@Status_kredit IS NULL OR ',' || REPLACE(@Status_kredit, ' ', '') || ',' LIKE '%,' || k.Status_kredit || ',%')
        AND (@Tip_posl_Opomena IS NULL OR ',' || REPLACE(@Tip_posl_Opomena, ' ', '') || ',' LIKE '%,' || k.Tip_posl_Opomena || ',%')
)
SELECT r.*, CASE WHEN r.Denovi <= 0 THEN 0
    ELSE IFNULL((SELECT MIN(v) FROM Sk WHERE v > 0 AND v >= r.Denovi), -1) END AS Skala
FROM Rati r ORDER BY r.Sifra_oe, r.Broj_kredit, r.Rbr_KreditTrans;
