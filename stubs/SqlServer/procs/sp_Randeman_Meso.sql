-- Stand-in for SQL Server: procedure sp_Randeman_Meso, the meat yield (a-rand-meso): the articles
-- delivered ('I') out of the units of plant @Koi_OE (SGrOrg) in the period, with the pieces and
-- weight, the stored yield % (Stavr.Proc_Rand / 100) and the live weight it stands for (weight /
-- yield); subgroup @Podgrupa filters. @KolicVlez and @Alt_KolicVlez are the weight and pieces taken
-- in ('V') by those units in the period, of supplier @Dobavuvac when given.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, SUM(s.Alt_Kolic) AS Alt_Kolic, SUM(s.Kolic) AS Kolic, MAX(s.Proc_Rand) / 100.0 AS ProcRand,
    CASE WHEN MAX(s.Proc_Rand) > 0 THEN ROUND(SUM(s.Kolic) / (MAX(s.Proc_Rand) / 10000.0), 2) ELSE 0 END AS ZivaMera
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE d.VlIzl = 'I' AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Podgrupa IS NULL OR k.Sifra_Podg = @Podgrupa)
GROUP BY s.Sifra_Art ORDER BY s.Sifra_Art;
SELECT COALESCE(SUM(s.Kolic), 0) AS KolicVlez, COALESCE(SUM(s.Alt_Kolic), 0) AS Alt_KolicVlez
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.VlIzl = 'V' AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Dobavuvac IS NULL OR d.Sifra_Kup = @Dobavuvac);
