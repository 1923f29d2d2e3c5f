-- Stand-in for SQL Server: procedure sp_OdFiTabela (IzvFin.PrFiTabela, a-pregl_fitab under a-fittab):
-- a user-defined financial table computed from the stored ledger: the journal postings (GStav, not
-- the client summary rows) and the client financial documents (ANFINDOK), of a unit or all. A row
-- from accounts (K) adds, with each account's sign, its debit (D), credit (P), debit balance (SD)
-- or credit balance (SP) of the period (T), before it (P) or up to its end (V), on the account
-- exactly or on every account starting with it; a sum row (Z) adds the rows it names with their
-- signs; the row's own sign turns it.
WITH Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Konta AS (
    SELECT k.FiID, k.RbrFi, CASE WHEN k.Znak = '-' THEN -1 ELSE 1 END *
           IFNULL((SELECT SUM(CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END)
                   FROM Knizenja g
                   WHERE (g.Kto = k.Kto_Anal OR (IFNULL(k.Egzaktno_Kto, 'N') <> 'D' AND g.Kto LIKE k.Kto_Anal || '%'))
                     AND (@Za_OrgEd IS NULL OR g.Sifra_OE = @Za_OrgEd)
                     AND (k.TekPocVk = 'P' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) < date(@Datum_Od))
                          OR k.TekPocVk = 'T' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do))
                          OR IFNULL(k.TekPocVk, 'V') NOT IN ('P', 'T') AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do)))), 0) AS Iznos
    FROM FiKonta k WHERE k.FiID = @FiID
), Redovi AS (
    SELECT s.FiID, s.RbrFi, s.Opis, s.OdKade, s.Znak, IFNULL((SELECT SUM(Iznos) FROM Konta k WHERE k.RbrFi = s.RbrFi), 0) AS Iznos
    FROM FiStavki s WHERE s.FiID = @FiID
)
SELECT r.FiID, r.RbrFi, r.Opis, r.OdKade,
       ROUND(CASE WHEN r.Znak = '-' THEN -1 ELSE 1 END * CASE WHEN r.OdKade = 'Z'
           THEN IFNULL((SELECT SUM(CASE WHEN z.Znak = '-' THEN -o.Iznos ELSE o.Iznos END) FROM FiZbir z JOIN Redovi o ON o.RbrFi = z.OdRbrFi
                        WHERE z.FiID = r.FiID AND z.RbrFi = r.RbrFi), 0)
           ELSE r.Iznos END, 2) AS Iznos
FROM Redovi r
ORDER BY r.RbrFi;
