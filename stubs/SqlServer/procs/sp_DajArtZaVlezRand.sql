-- Stand-in for SQL Server: procedure sp_DajArtZaVlezRand, the intake for yield (a-vlezporand,
-- ObrVlezPoRandeman.Raspredelba): the articles delivered on @Datum out of the units of plant
-- @Sif_GrOrgI (SGrOrg) by the issue types of the list @TipDok_Izl, with the pieces (Alt_Kolic) and
-- weight delivered, the yield % stored on their items (Stavr.Proc_Rand keeps it times 100) and the
-- tariff; @PrimBr and @PrimTez are the pieces and weight of the marked intake receipts (@KoiDokrID,
-- a list of DokrID) of supplier @Sifra_Kup.
SELECT s.Sifra_Art, k.ImeArt, SUM(s.Alt_Kolic) AS IspBr, SUM(s.Kolic) AS IspTez, MAX(s.Proc_Rand) / 100.0 AS ProcRand,
    t.ProcOsn, k.Sifra_Tar
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE d.VlIzl = 'I' AND date(d.Datum_dok) = date(@Datum)
  AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrgI)
  AND ',' || REPLACE(@TipDok_Izl, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%'
GROUP BY s.Sifra_Art ORDER BY s.Sifra_Art;
SELECT COALESCE(SUM(s.Alt_Kolic), 0) AS PrimBr, COALESCE(SUM(s.Kolic), 0) AS PrimTez
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE ',' || REPLACE(@KoiDokrID, ' ', '') || ',' LIKE '%,' || d.DokrID || ',%' AND (@Sifra_Kup = '' OR d.Sifra_Kup = @Sifra_Kup);
