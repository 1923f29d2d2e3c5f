-- Stand-in for SQL Server: procedure sp_OdFiTabelaPoPer (IzvFin.PrFiTabela, a-pregl_per_fitab): the
-- user-defined financial table @FiID computed as sp_OdFiTabela does (the journal postings GStav
-- without the client summary rows, and ANFINDOK; accounts' debit, credit or balance with their
-- signs; sum rows of other rows), of unit @Za_OrgEd or all, for several windows at once: Iznos the
-- period @Datum_Od..@Datum_Do, Minat the same period a year before (@So_MinatPer D), Kumul from the
-- first of the year to @Datum_Do and KumulMinat the same a year before (@So_Kumul D), and with
-- @Po_Meseci D Mes1..Mes12 the period's part in each month of @Datum_Do's year (P: Mes1 the month
-- before @Datum_Do's month, Mes2 that month).
WITH Prozorci AS (
    SELECT 'T' AS Koj, date(@Datum_Od) AS Od, date(@Datum_Do) AS Do
    UNION ALL SELECT 'M', date(@Datum_Od, '-1 year'), date(@Datum_Do, '-1 year') WHERE @So_MinatPer = 'D'
    UNION ALL SELECT 'K', date(@Datum_Do, 'start of year'), date(@Datum_Do) WHERE @So_Kumul = 'D'
    UNION ALL SELECT 'KM', date(@Datum_Do, '-1 year', 'start of year'), date(@Datum_Do, '-1 year') WHERE @So_Kumul = 'D' AND @So_MinatPer = 'D'
    UNION ALL SELECT 'M' || m.n, max(date(@Datum_Od), date(@Datum_Do, 'start of year', '+' || (m.n - 1) || ' months')),
                     min(date(@Datum_Do), date(@Datum_Do, 'start of year', '+' || m.n || ' months', '-1 day'))
              FROM (SELECT 1 AS n UNION ALL SELECT 2 UNION ALL SELECT 3 UNION ALL SELECT 4 UNION ALL SELECT 5 UNION ALL SELECT 6
                    UNION ALL SELECT 7 UNION ALL SELECT 8 UNION ALL SELECT 9 UNION ALL SELECT 10 UNION ALL SELECT 11 UNION ALL SELECT 12) m
              WHERE @Po_Meseci = 'D'
    UNION ALL SELECT 'M1', date(@Datum_Do, 'start of month', '-1 month'), date(@Datum_Do, 'start of month', '-1 day') WHERE @Po_Meseci = 'P'
    UNION ALL SELECT 'M2', date(@Datum_Do, 'start of month'), date(@Datum_Do) WHERE @Po_Meseci = 'P'
), Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Konta AS (
    SELECT w.Koj, k.RbrFi, CASE WHEN k.Znak = '-' THEN -1 ELSE 1 END *
           IFNULL((SELECT SUM(CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END)
                   FROM Knizenja g
                   WHERE (g.Kto = k.Kto_Anal OR (IFNULL(k.Egzaktno_Kto, 'N') <> 'D' AND g.Kto LIKE k.Kto_Anal || '%'))
                     AND (@Za_OrgEd IS NULL OR g.Sifra_OE = @Za_OrgEd)
                     AND (k.TekPocVk = 'P' AND date(g.Datum_Nal) < w.Od
                          OR k.TekPocVk = 'T' AND date(g.Datum_Nal) >= w.Od AND date(g.Datum_Nal) <= w.Do
                          OR IFNULL(k.TekPocVk, 'V') NOT IN ('P', 'T') AND date(g.Datum_Nal) <= w.Do)
                     AND w.Od <= w.Do), 0) AS Iznos
    FROM FiKonta k CROSS JOIN Prozorci w WHERE k.FiID = @FiID
), Redovi AS (
    SELECT w.Koj, s.RbrFi, s.Opis, s.OdKade, s.Znak, IFNULL((SELECT SUM(Iznos) FROM Konta k WHERE k.RbrFi = s.RbrFi AND k.Koj = w.Koj), 0) AS Iznos
    FROM FiStavki s CROSS JOIN Prozorci w WHERE s.FiID = @FiID
), Presmetani AS (
    SELECT r.Koj, r.RbrFi, r.Opis, r.OdKade,
           ROUND(CASE WHEN r.Znak = '-' THEN -1 ELSE 1 END * CASE WHEN r.OdKade = 'Z'
               THEN IFNULL((SELECT SUM(CASE WHEN z.Znak = '-' THEN -o.Iznos ELSE o.Iznos END) FROM FiZbir z JOIN Redovi o ON o.RbrFi = z.OdRbrFi AND o.Koj = r.Koj
                            WHERE z.FiID = @FiID AND z.RbrFi = r.RbrFi), 0)
               ELSE r.Iznos END, 2) AS Iznos
    FROM Redovi r
)
SELECT @FiID AS FiID, RbrFi, Opis, OdKade,
       SUM(CASE WHEN Koj = 'T' THEN Iznos ELSE 0 END) AS Iznos, SUM(CASE WHEN Koj = 'M' THEN Iznos ELSE 0 END) AS Minat,
       SUM(CASE WHEN Koj = 'K' THEN Iznos ELSE 0 END) AS Kumul, SUM(CASE WHEN Koj = 'KM' THEN Iznos ELSE 0 END) AS KumulMinat,
       SUM(CASE WHEN Koj = 'M1' THEN Iznos ELSE 0 END) AS Mes1, SUM(CASE WHEN Koj = 'M2' THEN Iznos ELSE 0 END) AS Mes2,
       SUM(CASE WHEN Koj = 'M3' THEN Iznos ELSE 0 END) AS Mes3, SUM(CASE WHEN Koj = 'M4' THEN Iznos ELSE 0 END) AS Mes4,
       SUM(CASE WHEN Koj = 'M5' THEN Iznos ELSE 0 END) AS Mes5, SUM(CASE WHEN Koj = 'M6' THEN Iznos ELSE 0 END) AS Mes6,
       SUM(CASE WHEN Koj = 'M7' THEN Iznos ELSE 0 END) AS Mes7, SUM(CASE WHEN Koj = 'M8' THEN Iznos ELSE 0 END) AS Mes8,
       SUM(CASE WHEN Koj = 'M9' THEN Iznos ELSE 0 END) AS Mes9, SUM(CASE WHEN Koj = 'M10' THEN Iznos ELSE 0 END) AS Mes10,
       SUM(CASE WHEN Koj = 'M11' THEN Iznos ELSE 0 END) AS Mes11, SUM(CASE WHEN Koj = 'M12' THEN Iznos ELSE 0 END) AS Mes12
FROM Presmetani
GROUP BY RbrFi, Opis, OdKade
ORDER BY RbrFi;
