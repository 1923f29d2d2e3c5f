-- Stand-in for SQL Server: procedure sp_SporedbaPlanOst, planned against achieved sales
-- (a-spor_plan_ost, IzvMater.PreglMesecIzvReal with KojIzv "S"): per article, the general plans'
-- items (PlanGenerStavki, by article) of the months inside @DatOd..@DatDo (none: all) against the
-- items of the sales document types @TipDokProd (a list; none: all outgoing) in that range,
-- domestic (@Dev 'N', no currency), export ('D') or both: quantity and value without tax after
-- discount, the difference, the share achieved and the achieved value in EUR at @Kurs_EUR. With
-- @Sif_GrPat the sales are those of the documents of the group's sales reps (SGrPat).
SELECT x.Sifra, a.ImeArt AS Ime, a.EdMera,
       SUM(x.PlanKol) AS PlanKolic, SUM(x.PlanVred) AS PlanVrednost,
       SUM(x.OstKol) AS OstKolic, SUM(x.OstVred) AS OstVrednost,
       SUM(x.OstVred) - SUM(x.PlanVred) AS Razlika,
       CASE WHEN SUM(x.PlanVred) <> 0 THEN ROUND(SUM(x.OstVred) * 100.0 / SUM(x.PlanVred), 2) ELSE 0 END AS Proc,
       ROUND(SUM(x.OstVred) / NULLIF(@Kurs_EUR, 0), 2) AS OstVrednostEUR
FROM (SELECT p.Sif_PodelArt AS Sifra, p.Kolic AS PlanKol, p.Vrednost AS PlanVred, 0 AS OstKol, 0 AS OstVred
      FROM PlanGenerStavki p
      WHERE (@DatOd IS NULL OR printf('%04d-%02d-01', p.Godina, p.Mesec) >= date(@DatOd, 'start of month'))
        AND (@DatDo IS NULL OR printf('%04d-%02d-01', p.Godina, p.Mesec) <= date(@DatDo))
      UNION ALL
      SELECT s.Sifra_Art, 0, 0, s.Kolic, s.Kolic * s.Cena * (1 - IFNULL(s.Uces, 0) / 100.0)
      FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
      WHERE s.VlIzl = 'I'
        AND (@TipDokProd IS NULL OR ',' || REPLACE(REPLACE(@TipDokProd, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
        AND (@DatOd IS NULL OR date(s.Datum_Dok) >= date(@DatOd)) AND (@DatDo IS NULL OR date(s.Datum_Dok) <= date(@DatDo))
        AND (@Sif_GrPat IS NULL OR CAST(d.Sifra_Pat AS INT) IN (SELECT CAST(g.Sifra_Pat AS INT) FROM SGrPat g WHERE g.Sif_GrPat = @Sif_GrPat))
        AND (@Dev IS NULL OR @Dev = 'T' OR (@Dev = 'N' AND IFNULL(d.KojaVal, '') = '') OR (@Dev = 'D' AND IFNULL(d.KojaVal, '') <> ''))) x
JOIN KatArt a ON a.Sifra_Art = x.Sifra
GROUP BY x.Sifra, a.ImeArt, a.EdMera
ORDER BY x.Sifra;
