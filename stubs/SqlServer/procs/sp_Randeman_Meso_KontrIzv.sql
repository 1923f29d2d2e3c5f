-- Stand-in for SQL Server: procedure sp_Randeman_Meso_KontrIzv (a-kontr-meso): the control of the
-- meat delivered: per article, the pieces and weight that went out ('I') of the units of group
-- @Koi_OE_Distrib (SGrOrg) or of unit @Sifra_OE in the period, and each one's share of the live
-- weight taken in ('V') by those units in the period, which @PrimSurVoPogon returns.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, SUM(s.Alt_Kolic) AS Alt_Kolic, SUM(s.Kolic) AS Kolic,
    CASE WHEN v.Vlez > 0 THEN ROUND(SUM(s.Kolic) * 100.0 / v.Vlez, 2) ELSE 0 END AS ProcOdVlez
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art,
    (SELECT COALESCE(SUM(t.Kolic), 0) AS Vlez FROM Stavr t JOIN Dokr e ON e.DokrID = t.DokrID
     WHERE e.VlIzl = 'V' AND (@Koi_OE_Distrib IS NULL OR e.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE_Distrib))
       AND (@Sifra_OE IS NULL OR e.Sifra_oe = @Sifra_OE)
       AND (@Datum_Od IS NULL OR date(e.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(e.Datum_dok) <= date(@Datum_Do))) v
WHERE d.VlIzl = 'I' AND (@Koi_OE_Distrib IS NULL OR d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE_Distrib))
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
GROUP BY s.Sifra_Art ORDER BY s.Sifra_Art;
SELECT COALESCE(SUM(t.Kolic), 0) AS PrimSurVoPogon FROM Stavr t JOIN Dokr e ON e.DokrID = t.DokrID
WHERE e.VlIzl = 'V' AND (@Koi_OE_Distrib IS NULL OR e.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE_Distrib))
  AND (@Sifra_OE IS NULL OR e.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(e.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(e.Datum_dok) <= date(@Datum_Do));
