-- Stand-in for SQL Server: procedure sp_OdFiTabelaPoOrgEd (IzvFin.PrFiTabela, a-pregl_fitab "Po org.
-- ed."): the user-defined financial table @FiID computed as sp_OdFiTabela does (the journal
-- postings GStav without the client summary rows, and ANFINDOK; each account row's debit, credit or
-- balance of the period @Datum_Od..@Datum_Do, before it or up to its end, with its signs; sum rows
-- of other rows), once per unit: the units of the unit group @Za_GrOrgEd (SGrOrg; the screen saves
-- the ticked units as group COSTMO), without a group every unit with postings up to @Datum_Do. One
-- row per table row and unit.
WITH Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Edinici AS (
    SELECT o.Sifra_OE, o.ImeOrg FROM OrgEd o
    WHERE CASE WHEN @Za_GrOrgEd IS NULL OR @Za_GrOrgEd = ''
               THEN o.Sifra_OE IN (SELECT Sifra_OE FROM Knizenja WHERE @Datum_Do IS NULL OR date(Datum_Nal) <= date(@Datum_Do))
               ELSE o.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Za_GrOrgEd) END
), Konta AS (
    SELECT e.Sifra_OE, k.RbrFi, CASE WHEN k.Znak = '-' THEN -1 ELSE 1 END *
           IFNULL((SELECT SUM(CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END)
                   FROM Knizenja g
                   WHERE (g.Kto = k.Kto_Anal OR (IFNULL(k.Egzaktno_Kto, 'N') <> 'D' AND g.Kto LIKE k.Kto_Anal || '%'))
                     AND g.Sifra_OE = e.Sifra_OE
                     AND (k.TekPocVk = 'P' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) < date(@Datum_Od))
                          OR k.TekPocVk = 'T' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do))
                          OR IFNULL(k.TekPocVk, 'V') NOT IN ('P', 'T') AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do)))), 0) AS Iznos
    FROM FiKonta k CROSS JOIN Edinici e WHERE k.FiID = @FiID
), Redovi AS (
    SELECT e.Sifra_OE, s.RbrFi, s.Opis, s.OdKade, s.Znak,
           IFNULL((SELECT SUM(Iznos) FROM Konta k WHERE k.RbrFi = s.RbrFi AND k.Sifra_OE = e.Sifra_OE), 0) AS Iznos
    FROM FiStavki s CROSS JOIN Edinici e WHERE s.FiID = @FiID
)
SELECT @FiID AS FiID, r.RbrFi, r.Opis, r.OdKade, r.Sifra_OE, e.ImeOrg,
       ROUND(CASE WHEN r.Znak = '-' THEN -1 ELSE 1 END * CASE WHEN r.OdKade = 'Z'
           THEN IFNULL((SELECT SUM(CASE WHEN z.Znak = '-' THEN -o.Iznos ELSE o.Iznos END) FROM FiZbir z JOIN Redovi o ON o.RbrFi = z.OdRbrFi AND o.Sifra_OE = r.Sifra_OE
                        WHERE z.FiID = @FiID AND z.RbrFi = r.RbrFi), 0)
           ELSE r.Iznos END, 2) AS Iznos
FROM Redovi r JOIN Edinici e ON e.Sifra_OE = r.Sifra_OE
ORDER BY r.RbrFi, r.Sifra_OE;
