-- Stand-in for SQL Server: procedure sp_OdFiTabelaPoPerTX (IzvFin.PrFiTabela, a-pregl_per_fitab "Za
-- period" with the year before and the cumulative ticked, with Konfig KojaFirma TX): the
-- user-defined financial table @FiID computed as sp_OdFiTabela does (the journal postings GStav
-- without the client summary rows, and ANFINDOK; accounts' debit, credit or balance with their
-- signs; sum rows of other rows), of unit @Za_OrgEd or all: Iznos the period @Datum_Od..@Datum_Do,
-- Minat the same period a year before, Kumul from the first of the year to @Datum_Do and KumulMinat
-- the same a year before.
WITH Prozorci AS (
    SELECT 'T' AS Koj, date(@Datum_Od) AS Od, date(@Datum_Do) AS Do
    UNION ALL SELECT 'M', date(@Datum_Od, '-1 year'), date(@Datum_Do, '-1 year')
    UNION ALL SELECT 'K', date(@Datum_Do, 'start of year'), date(@Datum_Do)
    UNION ALL SELECT 'KM', date(@Datum_Do, '-1 year', 'start of year'), date(@Datum_Do, '-1 year')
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
       SUM(CASE WHEN Koj = 'K' THEN Iznos ELSE 0 END) AS Kumul, SUM(CASE WHEN Koj = 'KM' THEN Iznos ELSE 0 END) AS KumulMinat
FROM Presmetani
GROUP BY RbrFi, Opis, OdKade
ORDER BY RbrFi;
