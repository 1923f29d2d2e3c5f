-- Stand-in for SQL Server: procedure sp_OdFiTabelaPoGrOrg (IzvFin.PrFiTabela, a-pregl_fitab "Po grupa
-- org. ed."): the user-defined financial table @FiID computed as sp_OdFiTabela does (the journal
-- postings GStav without the client summary rows, and ANFINDOK; each account row's debit, credit or
-- balance of the period @Datum_Od..@Datum_Do, before it or up to its end, with its signs; sum rows
-- of other rows), once per unit group ticked on the screen (@Za_GrOrgEd, codes separated by commas,
-- e.g. "G86,G87,") over the units of that group (SGrOrg). One row per table row and group.
WITH Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Grupi AS (
    SELECT Sif_GrOrg, Ime_GrOrg FROM GrOrg
    WHERE ',' || replace(IFNULL(@Za_GrOrgEd, ''), ' ', '') LIKE '%,' || Sif_GrOrg || ',%'
), Konta AS (
    SELECT gr.Sif_GrOrg, k.RbrFi, CASE WHEN k.Znak = '-' THEN -1 ELSE 1 END *
           IFNULL((SELECT SUM(CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END)
                   FROM Knizenja g
                   WHERE (g.Kto = k.Kto_Anal OR (IFNULL(k.Egzaktno_Kto, 'N') <> 'D' AND g.Kto LIKE k.Kto_Anal || '%'))
                     AND g.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg s WHERE s.Sif_GrOrg = gr.Sif_GrOrg)
                     AND (k.TekPocVk = 'P' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) < date(@Datum_Od))
                          OR k.TekPocVk = 'T' AND (@Datum_Od IS NULL OR date(g.Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do))
                          OR IFNULL(k.TekPocVk, 'V') NOT IN ('P', 'T') AND (@Datum_Do IS NULL OR date(g.Datum_Nal) <= date(@Datum_Do)))), 0) AS Iznos
    FROM FiKonta k CROSS JOIN Grupi gr WHERE k.FiID = @FiID
), Redovi AS (
    SELECT gr.Sif_GrOrg, s.RbrFi, s.Opis, s.OdKade, s.Znak,
           IFNULL((SELECT SUM(Iznos) FROM Konta k WHERE k.RbrFi = s.RbrFi AND k.Sif_GrOrg = gr.Sif_GrOrg), 0) AS Iznos
    FROM FiStavki s CROSS JOIN Grupi gr WHERE s.FiID = @FiID
)
SELECT @FiID AS FiID, r.RbrFi, r.Opis, r.OdKade, r.Sif_GrOrg, gr.Ime_GrOrg,
       ROUND(CASE WHEN r.Znak = '-' THEN -1 ELSE 1 END * CASE WHEN r.OdKade = 'Z'
           THEN IFNULL((SELECT SUM(CASE WHEN z.Znak = '-' THEN -o.Iznos ELSE o.Iznos END) FROM FiZbir z JOIN Redovi o ON o.RbrFi = z.OdRbrFi AND o.Sif_GrOrg = r.Sif_GrOrg
                        WHERE z.FiID = @FiID AND z.RbrFi = r.RbrFi), 0)
           ELSE r.Iznos END, 2) AS Iznos
FROM Redovi r JOIN Grupi gr ON gr.Sif_GrOrg = r.Sif_GrOrg
ORDER BY r.RbrFi, r.Sif_GrOrg;
