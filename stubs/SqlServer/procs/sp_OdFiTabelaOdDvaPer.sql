-- Stand-in for SQL Server: procedure sp_OdFiTabelaOdDvaPer (IzvFin.PrFiTabela, a-pregl_per_fitab
-- "Sporedba na dva perioda", shown with Konfig KojaFirma ELLEBEX): the user-defined financial table
-- @FiID computed as sp_OdFiTabela does (the journal postings GStav without the client summary rows,
-- and ANFINDOK; accounts' debit, credit or balance with their signs; sum rows of other rows), of
-- unit @Za_OrgEd or the units of group @Za_GrOrgEd (SGrOrg) or all, for two periods side by side:
-- Iznos the period @Datum_Od..@Datum_Do, Iznos2 the period @Datum_Od2..@Datum_Do2, Razlika the
-- second less the first. Not read: @Po_Meseci, @So_MinatPer and @So_Kumul (the one-period layout's
-- month, last-year and cumulative columns, which this comparison has not), @DivizijaOd (Konfig
-- divizspec; the table's rows choose no division) and @Konto_Raspr (the account of the screen's
-- distribution key, "Kluc rasp": the stand-in keeps no rule that spreads a table's costs by it).
WITH Prozorci AS (
    SELECT 'T' AS Koj, date(@Datum_Od) AS Od, date(@Datum_Do) AS Do
    UNION ALL SELECT 'T2', date(@Datum_Od2), date(@Datum_Do2)
), Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Konta AS (
    SELECT w.Koj, k.RbrFi, CASE WHEN k.Znak = '-' THEN -1 ELSE 1 END *
           IFNULL((SELECT SUM(CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END)
                   FROM Knizenja g
                   WHERE (g.Kto = k.Kto_Anal OR (IFNULL(k.Egzaktno_Kto, 'N') <> 'D' AND g.Kto LIKE k.Kto_Anal || '%'))
                     AND (@Za_OrgEd IS NULL OR g.Sifra_OE = @Za_OrgEd)
                     AND (@Za_GrOrgEd IS NULL OR g.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Za_GrOrgEd))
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
       SUM(CASE WHEN Koj = 'T' THEN Iznos ELSE 0 END) AS Iznos, SUM(CASE WHEN Koj = 'T2' THEN Iznos ELSE 0 END) AS Iznos2,
       SUM(CASE WHEN Koj = 'T2' THEN Iznos WHEN Koj = 'T' THEN -Iznos ELSE 0 END) AS Razlika
FROM Presmetani
GROUP BY RbrFi, Opis, OdKade
ORDER BY RbrFi;
