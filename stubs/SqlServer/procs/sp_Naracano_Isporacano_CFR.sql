-- Stand-in for SQL Server: procedure sp_Naracano_Isporacano_CFR (IzvEdnost.CFR_Report, a-cfr-rpt; Case
-- Fill Rate): the orders of the types in @TipNaracList (Naracki, StaNaracki) against the items of the
-- documents of the types in @TipDokList that deliver them (Dokr's Sifra_OeNar / Sifra_Nar /
-- Broj_Nar), of unit @Sifra_OE_Fri, in the order date range and of salesman @Sifra_Pat; one row a
-- salesman, client and article: ordered, delivered and the fill rate in %.
WITH Red AS (
    SELECT n.Sifra_oe, n.Sifra_Pat, n.Sifra_Kup, s.Sifra_Art, s.Kolic AS Naracano,
           IFNULL((SELECT SUM(i.Kolic) FROM Dokr d JOIN Stavr i ON i.DokrID = d.DokrID
                   WHERE d.Sifra_OeNar = CAST(n.Sifra_oe AS TEXT) AND d.Sifra_Nar = CAST(n.Sifra_nar AS TEXT) AND d.Broj_Nar = CAST(n.Broj_nar AS TEXT)
                     AND i.Sifra_Art = s.Sifra_Art
                     AND (@TipDokList IS NULL OR ',' || REPLACE(@TipDokList, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')), 0) AS Isporacano
    FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID
    WHERE (@TipNaracList IS NULL OR ',' || REPLACE(@TipNaracList, ' ', '') || ',' LIKE '%,' || n.Sifra_nar || ',%')
      AND (@Sifra_OE_Fri IS NULL OR n.Sifra_oe = @Sifra_OE_Fri)
      AND (@Datum_Dok_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Dok_Do))
      AND (@Sifra_Pat IS NULL OR n.Sifra_Pat = @Sifra_Pat)
)
SELECT r.Sifra_oe AS Sifra_OE, r.Sifra_Pat, r.Sifra_Kup, k.ImeKup, r.Sifra_Art, a.imeart AS ImeArt,
       SUM(r.Naracano) AS Naracano, SUM(r.Isporacano) AS Isporacano,
       ROUND(100.0 * SUM(r.Isporacano) / NULLIF(SUM(r.Naracano), 0), 2) AS CFR
FROM Red r LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
GROUP BY r.Sifra_oe, r.Sifra_Pat, r.Sifra_Kup, k.ImeKup, r.Sifra_Art, a.imeart
ORDER BY r.Sifra_oe, r.Sifra_Pat, r.Sifra_Kup, r.Sifra_Art;
