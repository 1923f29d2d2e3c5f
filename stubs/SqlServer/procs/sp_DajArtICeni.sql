-- Stand-in for SQL Server: procedure sp_DajArtICeni (ObrPromCeniGrupno.Predlozi): the articles to
-- reprice with their price (the current one in unit @Sifra_OECeni: its price change saved last, RazlCeni,
-- else KatArt.Cena), purchase price, VAT rate and whether the unit's prices include it;
-- chosen by supplier (KatArt.Kto), group, subgroup, or the items of one document.
-- @Sif_GrOrgCeni (the unit group whose prices are changed) chooses no articles; whether the prices
-- include VAT is read from the unit @Sifra_OECeni.
SELECT k.Sifra_Art, k.ImeArt, k.EdMera, c.Cena, k.Nabavna, t.ProcOsn AS Posn,
       IFNULL((SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = CAST(@Sifra_OECeni AS INTEGER)), 'N') AS DanCena
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
-- (a column of either table, so the price keeps its decimal type)
JOIN (SELECT r.Sifra_Art, r.KrajnaCena AS Cena FROM RazlCeni r WHERE r.RDokID = (SELECT n.RDokID FROM RazlCeni n
        WHERE n.Sifra_OE = CAST(@Sifra_OECeni AS INTEGER) AND n.Sifra_Art = r.Sifra_Art ORDER BY n.RDokID DESC LIMIT 1)
      UNION ALL SELECT k2.Sifra_Art, k2.Cena FROM KatArt k2 WHERE NOT EXISTS (SELECT 1 FROM RazlCeni n
        WHERE n.Sifra_OE = CAST(@Sifra_OECeni AS INTEGER) AND n.Sifra_Art = k2.Sifra_Art)) c ON c.Sifra_Art = k.Sifra_Art
WHERE (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Broj_Dok IS NULL OR k.Sifra_Art IN (SELECT s.Sifra_Art FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
       WHERE d.Sifra_oe = CAST(@Sifra_OEDok AS INTEGER) AND d.Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND d.Broj_dok = CAST(@Broj_Dok AS INTEGER)))
ORDER BY k.Sifra_Art;
