-- Stand-in for SQL Server: procedure sp_Pregled_RPopis (a-kusok_visok_popis, a-zaliha_popis,
-- the shortage / surplus documents of a-zpopis): the processed count of a unit (@Sifra_OE, or the
-- units of group @Grupa_OrgEd) on day @Datum, per article counted and book quantity, the price,
-- the values and the difference. @KusokVisok keeps K short, V over, T equal rows (any of the
-- letters given; NULL or blank all); articles @Sifra_art_Od..@Sifra_art_Do, group, subgroup, the
-- article's location @Lokacija (@KFLokacija 'D': every other location). The price (Konfig
-- ostavi_ceni_popis_izv D shows the choice and the end date): @KojaCena K or none the count's own,
-- P the unit's last purchase price (its receipts' NabCena, VlIzl V) up to @Datum_Do, N their average
-- weighted by quantity, either without tax and the catalogue's Nabavna when the unit received none;
-- @CenaSoDanok N takes the tax off a count price kept with tax (DanCena D).
SELECT c.*, c.Popis - c.KnigSost AS Razlika,
       CASE WHEN c.Popis < c.KnigSost THEN c.KnigSost - c.Popis ELSE 0 END AS Kusok,
       CASE WHEN c.Popis > c.KnigSost THEN c.Popis - c.KnigSost ELSE 0 END AS Visok,
       round(c.Popis * c.Cena, 2) AS VrPopis, round(c.KnigSost * c.Cena, 2) AS VrZaliha,
       CASE WHEN c.Popis < c.KnigSost THEN round((c.KnigSost - c.Popis) * c.Cena, 2) ELSE 0 END AS VrKusok,
       CASE WHEN c.Popis > c.KnigSost THEN round((c.Popis - c.KnigSost) * c.Cena, 2) ELSE 0 END AS VrVisok
FROM (
    SELECT p.IDPopis, p.Sifra_Oe AS Sifra_OE, IFNULL(o.ImeOrg, '') AS ImeOrg, p.Datum, r.Sifra_art AS Sifra_Art,
           IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, k.Sifra_Podg, g.Sifra_Gr,
           r.Popis, r.KnigSost,
           CASE WHEN @KojaCena IN ('P', 'N') THEN COALESCE((SELECT CASE @KojaCena WHEN 'P' THEN s.NabCena ELSE SUM(s.Kolic * s.NabCena * 1.0) OVER () / NULLIF(SUM(s.Kolic) OVER (), 0) END
                                                            FROM Stavr s WHERE s.Sifra_OE = p.Sifra_Oe AND s.Sifra_Art = r.Sifra_art AND s.VlIzl = 'V'
                                                              AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
                                                            ORDER BY s.Datum_Dok DESC, s.rowid DESC LIMIT 1), k.Nabavna)
                WHEN @CenaSoDanok = 'N' AND r.DanCena = 'D' THEN r.Cena / (1 + IFNULL(r.POsn, 0) / 100.0) ELSE r.Cena END AS Cena,
           CASE WHEN @KojaCena IN ('P', 'N') OR @CenaSoDanok = 'N' THEN 'N' ELSE IFNULL(r.DanCena, 'N') END AS DanCena, IFNULL(r.POsn, 0) AS POsn,
           IFNULL(r.Sifra_Tar, '') AS Sifra_Tar, r.KontrSer, r.Sifra_Boja, r.Sifra_Velic
    FROM RPopis r JOIN Popis p ON p.IDPopis = r.IDPopis
         LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_art LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
         LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
    WHERE (p.Sifra_Oe = @Sifra_OE OR (@Sifra_OE IS NULL AND p.Sifra_Oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Grupa_OrgEd)))
      AND date(p.Datum) = date(@Datum)
      AND (@Sifra_art_Od IS NULL OR r.Sifra_art >= @Sifra_art_Od) AND (@Sifra_art_Do IS NULL OR r.Sifra_art <= @Sifra_art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Lokacija IS NULL OR (IFNULL(k.lokacija, '') = @Lokacija) = (IFNULL(@KFLokacija, 'N') <> 'D'))
) c
WHERE trim(IFNULL(@KusokVisok, '')) = ''
   OR (c.Popis < c.KnigSost AND instr(@KusokVisok, 'K') > 0) OR (c.Popis > c.KnigSost AND instr(@KusokVisok, 'V') > 0)
   OR (c.Popis = c.KnigSost AND instr(@KusokVisok, 'T') > 0)
ORDER BY c.Sifra_OE, c.Sifra_Art;
