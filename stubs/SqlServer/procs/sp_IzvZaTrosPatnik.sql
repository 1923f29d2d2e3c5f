-- Stand-in for SQL Server: procedure sp_IzvZaTrosPatnik (IzvFin.IzvNaplata, a-izv_zanaplata): per unit (or
-- the listed units) in the period, the value of its sales to buyers (AnalStavr, without tax) and its
-- travel costs (TrosPatn); the report applies the screen's percent.
WITH P AS (
    SELECT a.Sifra_OE, SUM(a.Iznos) AS Prodazba, 0 AS Trosoci FROM AnalStavr a
    WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
      AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
      AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div)
    GROUP BY a.Sifra_OE
    UNION ALL
    SELECT t.Sifra_Oe, 0, SUM(t.Iznos) FROM TrosPatn t
    WHERE (@Datum_Dok_Od IS NULL OR t.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR t.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
    GROUP BY t.Sifra_Oe
)
SELECT P.Sifra_OE, MIN(o.ImeOrg) AS ImeOrg, ROUND(SUM(P.Prodazba), 2) AS Prodazba, ROUND(SUM(P.Trosoci), 2) AS Trosoci
FROM P LEFT JOIN OrgEd o ON o.Sifra_OE = P.Sifra_OE
WHERE (@Sifra_OE IS NULL OR P.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || P.Sifra_OE || ',%')
GROUP BY P.Sifra_OE
ORDER BY P.Sifra_OE;
