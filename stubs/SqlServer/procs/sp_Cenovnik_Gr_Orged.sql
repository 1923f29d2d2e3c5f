-- Stand-in for SQL Server: procedure sp_Cenovnik_Gr_Orged (IzvMater.Cenovnik.vb Cenovnik; a-cenovnik for a
-- group of units or several checked units): the price list as sp_lanvenex_zaliha_oe gives it for one
-- unit, with the stock summed over the units @Koi_OE names (a list "97,98" or a group of units,
-- SGrOrg; @Sifra_OE as well when given): per article its inputs, outputs, stock, last and average purchase price there and its
-- catalog prices (KatArt). Filters as sp_lanvenex_zaliha_oe's (@Koi_Artikli, article range, supplier,
-- group, subgroup, tariff, location, active flag, part of the name, @Iskluci, @SiteArt, @Tip_Podr),
-- and brand (sifra_drg), division and the article marks @ADrugo1..5.
SELECT * FROM (
  SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, p.Sifra_gr AS Sifra_Gr, g.Ime_Gr, a.Sifra_Podg AS Sifra_Podg, p.Ime_Podg,
         a.Sifra_Tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn, a.Lokacija AS Lokacija, a.Kto AS Kto,
         IFNULL(z.Vlez, 0) AS Vlez, IFNULL(z.Izlez, 0) AS Izlez, IFNULL(z.Vlez, 0) - IFNULL(z.Izlez, 0) AS Zaliha,
         COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), NULLIF(a.Cena, 0), z.PoslCena, 0) AS Cena, IFNULL((SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = @Sifra_OE), 'D') AS DanCena,
         IFNULL(NULLIF(a.ImaKomerc, 0), 1) AS ImaKomerc,
         IFNULL(a.DogCena, 0) AS Dogcena, IFNULL(a.MalCena, 0) AS Malcena, IFNULL(a.GotCena, 0) AS Gotcena,
         IFNULL(a.SpeCena, 0) AS SpeCena, IFNULL(a.Nabavna, 0) AS Nabavna,
         COALESCE(z.PoslNab, a.Nabavna, 0) AS NNabCena, IFNULL(z.ProsNab, 0) AS ProsNabCena,
         ROUND((IFNULL(z.Vlez, 0) - IFNULL(z.Izlez, 0)) * COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), NULLIF(a.Cena, 0), z.PoslCena, 0), 2) AS Vrednost,
         z.Sifra_Art IS NOT NULL AS ImaStavki,
         IFNULL(a.Nom, '') AS Nomen, IFNULL(a.ImeArt2, '') AS ImeArt2, IFNULL(a.ImaBroevi, 0) AS ImaBroevi, IFNULL(a.DeklArt, '') AS DeklArt, IFNULL(a.Alt_Ime, '') AS Alt_ime,
         IFNULL(a.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(a.RokTraDen, 0) AS RokTraDen, IFNULL(a.VoPDA, '') AS VoPDA
  FROM KatArt a
  LEFT JOIN (SELECT s.Sifra_Art,
                    SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
                    SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
                    (SELECT COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND (@Sifra_OE IS NULL OR s2.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s2.Sifra_OE || ',%'
                      OR s2.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))
                     ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslCena,
                    (SELECT COALESCE(NULLIF(s2.NabCena, 0), NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND (@Sifra_OE IS NULL OR s2.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s2.Sifra_OE || ',%'
                      OR s2.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))
                     AND s2.VlIzl = 'V' ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslNab,
                    SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena) END)
                      / NULLIF(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS ProsNab
             FROM Stavr s WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%'
                      OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE)) GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_gr
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
    AND (@ImeArtDel IS NULL OR a.ImeArt LIKE '%' || @ImeArtDel || '%')
    AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
    AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand) AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div)
    AND (@ADrugo1 IS NULL OR a.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR a.Drugo2 = @ADrugo2) AND (@ADrugo3 IS NULL OR a.Drugo3 = @ADrugo3)
    AND (@ADrugo4 IS NULL OR a.Drugo4 = @ADrugo4) AND (@ADrugo5 IS NULL OR a.Drugo5 = @ADrugo5)
) x
WHERE (@SiteArt = 'D' OR ImaStavki)
  AND (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
       OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0))
ORDER BY CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg WHEN 'L' THEN Lokacija ELSE '' END, Sifra_Art;
