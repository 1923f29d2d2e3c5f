-- Stand-in for SQL Server: procedure sp_IzvZaTrosPatnik (IzvFin.IzvNaplata, a-izv_zanaplata): per unit (or
-- the listed units) in the period, the value of its sales to buyers (AnalStavr, without tax) and its
-- travel costs (TrosPatn); the report applies the screen's percent. The sales are those to clients
-- of the client classes @Sifra_1K .. @Sifra_7K (Komint Kdrugo1 .. 7; @KFPod1 .. 7 'D': all but it).
WITH P AS (
    SELECT a.Sifra_OE, SUM(a.Iznos) AS Prodazba, 0 AS Trosoci FROM AnalStavr a
    WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
      AND (@Datum_Dok_Od IS NULL OR a.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR a.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
      AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div)
      AND (@Sifra_1K IS NULL OR (IFNULL((SELECT CAST(Kdrugo1 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_1K AS INTEGER)) <> (IFNULL(@KFPod1, '') = 'D'))
      AND (@Sifra_2K IS NULL OR (IFNULL((SELECT CAST(Kdrugo2 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_2K AS INTEGER)) <> (IFNULL(@KFPod2, '') = 'D'))
      AND (@Sifra_3K IS NULL OR (IFNULL((SELECT CAST(Kdrugo3 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_3K AS INTEGER)) <> (IFNULL(@KFPod3, '') = 'D'))
      AND (@Sifra_4K IS NULL OR (IFNULL((SELECT CAST(Kdrugo4 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_4K AS INTEGER)) <> (IFNULL(@KFPod4, '') = 'D'))
      AND (@Sifra_5K IS NULL OR (IFNULL((SELECT CAST(Kdrugo5 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_5K AS INTEGER)) <> (IFNULL(@KFPod5, '') = 'D'))
      AND (@Sifra_6K IS NULL OR (IFNULL((SELECT CAST(Kdrugo6 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_6K AS INTEGER)) <> (IFNULL(@KFPod6, '') = 'D'))
      AND (@Sifra_7K IS NULL OR (IFNULL((SELECT CAST(Kdrugo7 AS INTEGER) FROM Komint WHERE Sifra_Kup = a.Sifra_Kup), -1) = CAST(@Sifra_7K AS INTEGER)) <> (IFNULL(@KFPod7, '') = 'D'))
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
