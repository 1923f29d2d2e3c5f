-- Stand-in for SQL Server: procedure sp_CRR_report (IzvEdnost.CRR_Report, a-crr-rpt; Claims, Returns &
-- Refusals): the items of the return documents whose type is in the list @Sifra_Dok_Storno (all
-- types when none), of unit @Sifra_OE_Storno, in the date range and of salesman @Sifra_Pat_Storno,
-- one row a client and article with the quantity and value returned and the share of that client's
-- deliveries of the article in the same range (types not in the list, outgoing items).
SELECT s.Sifra_OE, s.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.imeart AS ImeArt, a.Edmera AS EdMera,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * s.Cena), 2) AS Iznos,
       (SELECT SUM(i.Kolic) FROM Stavr i JOIN Dokr di ON di.DokrID = i.DokrID
        WHERE i.Sifra_OE = s.Sifra_OE AND i.Sifra_Kup = s.Sifra_Kup AND i.Sifra_Art = s.Sifra_Art AND i.VlIzl = 'I'
          AND (@Datum_Dok_Od IS NULL OR date(i.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(i.Datum_Dok) <= date(@Datum_Dok_Do))
          AND (@Sifra_Pat_Storno IS NULL OR di.Sifra_Pat = CAST(@Sifra_Pat_Storno AS TEXT))) AS Isporacano,
       ROUND(100.0 * SUM(s.Kolic) / NULLIF((SELECT SUM(i.Kolic) FROM Stavr i JOIN Dokr di ON di.DokrID = i.DokrID
        WHERE i.Sifra_OE = s.Sifra_OE AND i.Sifra_Kup = s.Sifra_Kup AND i.Sifra_Art = s.Sifra_Art AND i.VlIzl = 'I'
          AND (@Datum_Dok_Od IS NULL OR date(i.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(i.Datum_Dok) <= date(@Datum_Dok_Do))
          AND (@Sifra_Pat_Storno IS NULL OR di.Sifra_Pat = CAST(@Sifra_Pat_Storno AS TEXT))), 0), 2) AS ProcPovrat
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE (@Sifra_Dok_Storno IS NULL OR ',' || REPLACE(@Sifra_Dok_Storno, ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@Sifra_OE_Storno IS NULL OR s.Sifra_OE = @Sifra_OE_Storno)
  AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Pat_Storno IS NULL OR d.Sifra_Pat = CAST(@Sifra_Pat_Storno AS TEXT))
GROUP BY s.Sifra_OE, s.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.imeart, a.Edmera
ORDER BY s.Sifra_OE, s.Sifra_Kup, s.Sifra_Art;
