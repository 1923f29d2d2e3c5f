-- Stand-in for SQL Server: procedure sp_Randeman_Meso_So_KupDob, the meat yield's sub-report by
-- client: the articles delivered ('I') out of the units of plant @Koi_OE in the period, one row a
-- client and article with the pieces, weight and stored yield %; client @Sifra_Kup filters. Named only:
-- @Dobavuvac (the supplier whose intake sp_Randeman_Meso weighs; a delivery out keeps no tie to an
-- intake here) and @Podelba (a division number typed with no list behind it that the stand-in keeps).
SELECT d.Sifra_Kup, m.ImeKup, s.Sifra_Art, k.ImeArt, SUM(s.Alt_Kolic) AS Alt_Kolic, SUM(s.Kolic) AS Kolic,
    MAX(s.Proc_Rand) / 100.0 AS ProcRand
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
WHERE d.VlIzl = 'I' AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
GROUP BY d.Sifra_Kup, s.Sifra_Art ORDER BY d.Sifra_Kup, s.Sifra_Art;
