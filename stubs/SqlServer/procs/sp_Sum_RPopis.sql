-- Stand-in for SQL Server: procedure sp_Sum_RPopis (a-kusok_visok_popis without items): the
-- totals of the processed count of a unit (@Sifra_OE, or the units of group @Grupa_OrgEd) on day
-- @Datum, articles @Sifra_art_Od..@Sifra_art_Do, group, subgroup, into the output parameters
-- @VrPopis (counted value), @VrZaliha (book value), @VrKusok (shortage) and @VrVisok (surplus).
SELECT round(IFNULL(SUM(r.Popis * r.Cena), 0), 2) AS VrPopis, round(IFNULL(SUM(r.KnigSost * r.Cena), 0), 2) AS VrZaliha,
       round(IFNULL(SUM(CASE WHEN r.Popis < r.KnigSost THEN (r.KnigSost - r.Popis) * r.Cena ELSE 0 END), 0), 2) AS VrKusok,
       round(IFNULL(SUM(CASE WHEN r.Popis > r.KnigSost THEN (r.Popis - r.KnigSost) * r.Cena ELSE 0 END), 0), 2) AS VrVisok
FROM RPopis r JOIN Popis p ON p.IDPopis = r.IDPopis
     LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_art LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
WHERE (p.Sifra_Oe = @Sifra_OE OR (@Sifra_OE IS NULL AND p.Sifra_Oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Grupa_OrgEd)))
  AND date(p.Datum) = date(@Datum)
  AND (@Sifra_art_Od IS NULL OR r.Sifra_art >= @Sifra_art_Od) AND (@Sifra_art_Do IS NULL OR r.Sifra_art <= @Sifra_art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg);
