-- Stand-in for SQL Server: procedure sp_PopisiSporedba (a-spor_popisi, reports crSporPopisi and
-- crSporKusokVisok): each counted article of the stock counts chosen (unit @Sifra_OE or the units
-- in @Koi_OE, days @Datum_Od..@Datum_Do, the counts in @PopisID, articles, group, subgroup;
-- NULL for all) with its book stock on the count's day (Stavr) and the difference.
SELECT c.*, c.Popis - c.KnigSost AS Razlika, CASE WHEN c.Popis < c.KnigSost THEN c.KnigSost - c.Popis ELSE 0 END AS Kusok,
       CASE WHEN c.Popis > c.KnigSost THEN c.Popis - c.KnigSost ELSE 0 END AS Visok
FROM (
    SELECT p.IDPopis, p.Sifra_Oe AS Sifra_OE, IFNULL(o.ImeOrg, '') AS ImeOrg, p.Datum, p.Opis, l.Sifra_art AS Sifra_Art,
           IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, SUM(l.Popis) AS Popis,
           (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
            WHERE s.Sifra_OE = p.Sifra_Oe AND s.Sifra_Art = l.Sifra_art AND date(s.Datum_Dok) <= date(p.Datum)) AS KnigSost
    FROM LPopis l JOIN Popis p ON p.IDPopis = l.IDPopis
         LEFT JOIN KatArt k ON k.Sifra_Art = l.Sifra_art LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
         LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
    WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE)
      AND (@Koi_OE IS NULL OR ',' || replace(@Koi_OE, ' ', '') || ',' LIKE '%,' || p.Sifra_Oe || ',%')
      AND (@PopisID IS NULL OR ',' || replace(@PopisID, ' ', '') || ',' LIKE '%,' || p.IDPopis || ',%')
      AND (@Datum_Od IS NULL OR date(p.Datum) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(p.Datum) <= date(@Datum_Do))
      AND (@Sifra_art_Od IS NULL OR l.Sifra_art >= @Sifra_art_Od) AND (@Sifra_art_Do IS NULL OR l.Sifra_art <= @Sifra_art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
    GROUP BY p.IDPopis, l.Sifra_art
) c
ORDER BY c.Sifra_Art, c.Datum, c.Sifra_OE;
