-- Stand-in for SQL Server: procedure sp_FinKluc_Razvij_Art_Org (IzvFin.FinIzvDriv, a-pregl_fitab and
-- a-pregl_per_fitab with Konfig FinIzvSys D, "Raspored na trosoci", and its drill-down): the costs
-- of the period @Datum_Od..@Datum_Do, the journal postings (GStav without the client summary rows,
-- and ANFINDOK) on the accounts of the user-defined table @FiID (each account row with its debit,
-- credit or balance and its sign; narrowed to the accounts starting with @Kto_Anal when typed) or,
-- without a table, on the accounts starting with @Kto_Anal; of unit @Sifra_Oe, of the units of group
-- @Sif_GrOrg (SGrOrg) or of all, and of the cost's source unit @RazvijFiltOrg. Grouped by @GroupBy:
-- ORGTROS (the unit where the cost arose, a row the drill-down develops) and ORG by unit, GRORG by
-- unit group, KONTO by account; the ledger's postings carry no article, so the article groupings
-- (ARTTROS, GRUPA, PODOBLAST) and @RazvijFiltArt find no costs.
-- @PoOrg / @PoArt ('D') repeat what @GroupBy chooses (units or articles); @Sifra_Gr and
-- @Sifra_PodOblast filter the articles, which the ledger's postings do not carry.
WITH Knizenja AS (
    SELECT Kto_Anal AS Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM GStav WHERE IFNULL(OdKade, '') <> 'V'
    UNION ALL SELECT Kto, Sifra_OE, Datum_Nal, Dolzi, Pobaruva FROM ANFINDOK
), Konta AS (
    SELECT Kto_Anal, IFNULL(Egzaktno_Kto, 'N') AS Egzaktno, D_P_SD_SP, CASE WHEN Znak = '-' THEN -1 ELSE 1 END AS Znak
    FROM FiKonta WHERE @FiID IS NOT NULL AND FiID = @FiID
    UNION ALL SELECT @Kto_Anal, 'N', 'SD', 1 WHERE @FiID IS NULL AND @Kto_Anal IS NOT NULL
), Trosoci AS (
    SELECT g.Sifra_OE, g.Kto, k.Znak * CASE k.D_P_SD_SP WHEN 'D' THEN g.Dolzi WHEN 'P' THEN g.Pobaruva WHEN 'SP' THEN g.Pobaruva - g.Dolzi ELSE g.Dolzi - g.Pobaruva END AS Iznos
    FROM Knizenja g JOIN Konta k ON g.Kto = k.Kto_Anal OR (k.Egzaktno <> 'D' AND g.Kto LIKE k.Kto_Anal || '%')
    WHERE date(g.Datum_Nal) >= date(@Datum_Od) AND date(g.Datum_Nal) <= date(@Datum_Do)
      AND (@Kto_Anal IS NULL OR g.Kto LIKE @Kto_Anal || '%')
      AND (@Sifra_Oe IS NULL OR g.Sifra_OE = CAST(@Sifra_Oe AS INTEGER))
      AND (@Sif_GrOrg IS NULL OR g.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg))
      AND (@RazvijFiltOrg IS NULL OR g.Sifra_OE = CAST(@RazvijFiltOrg AS INTEGER))
      AND @RazvijFiltArt IS NULL
)
SELECT @GroupBy AS TipStavka, CAST(t.Sifra_OE AS TEXT) AS KlucStavka, '' AS KlucStavka2, IFNULL(o.ImeOrg, '') AS Opis, ROUND(SUM(t.Iznos), 2) AS Iznos
FROM Trosoci t LEFT JOIN OrgEd o ON o.Sifra_OE = t.Sifra_OE
WHERE @GroupBy IN ('ORGTROS', 'ORG')
GROUP BY t.Sifra_OE, o.ImeOrg
UNION ALL
SELECT 'GRORG', s.Sif_GrOrg, '', IFNULL(gr.Ime_GrOrg, ''), ROUND(SUM(t.Iznos), 2)
FROM Trosoci t JOIN SGrOrg s ON s.Sifra_OE = t.Sifra_OE LEFT JOIN GrOrg gr ON gr.Sif_GrOrg = s.Sif_GrOrg
WHERE @GroupBy = 'GRORG'
GROUP BY s.Sif_GrOrg, gr.Ime_GrOrg
UNION ALL
SELECT 'KONTO', t.Kto, '', IFNULL(a.ImeAnal, ''), ROUND(SUM(t.Iznos), 2)
FROM Trosoci t LEFT JOIN Anal a ON a.Kto_Anal = t.Kto
WHERE @GroupBy = 'KONTO'
GROUP BY t.Kto, a.ImeAnal
ORDER BY 1, 2;
