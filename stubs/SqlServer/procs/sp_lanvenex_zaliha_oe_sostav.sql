-- Stand-in for SQL Server: procedure sp_lanvenex_zaliha_oe_sostav, the current stock broken down into
-- components (a-tekzal "Razbij", IzvMater.ZalihaTek): as sp_lanvenex_zaliha_oe (the same columns,
-- filters and order), but each item (Stavr) of an article that has a bill of material (Sostav) counts
-- as its raw materials (Sifra_Sur, Ima_Kolic for Za_Kolku pieces) instead, so the stock is of the
-- components; they are valued at the catalog's prices.
WITH Razb AS (
  SELECT s.Sifra_Art, s.Sifra_OE, s.VlIzl, s.Kolic, s.DokCena, s.Cena, s.NabCena, s.Datum_Dok, s.DokID
  FROM Stavr s WHERE s.Sifra_OE = @Sifra_OE AND NOT EXISTS (SELECT 1 FROM Sostav c WHERE c.Sifra_Art = s.Sifra_Art)
  UNION ALL
  SELECT c.Sifra_Sur, s.Sifra_OE, s.VlIzl, s.Kolic * IFNULL(c.Ima_Kolic, 0) / COALESCE(NULLIF(c.Za_Kolku, 0), 1), 0, 0, 0, s.Datum_Dok, s.DokID
  FROM Stavr s JOIN Sostav c ON c.Sifra_Art = s.Sifra_Art WHERE s.Sifra_OE = @Sifra_OE
)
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
                    (SELECT COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) FROM Razb s2 WHERE s2.Sifra_Art = s.Sifra_Art AND s2.Sifra_OE = @Sifra_OE
                     ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslCena,
                    (SELECT COALESCE(NULLIF(s2.NabCena, 0), NULLIF(s2.DokCena, 0), s2.Cena) FROM Razb s2 WHERE s2.Sifra_Art = s.Sifra_Art AND s2.Sifra_OE = @Sifra_OE
                     AND s2.VlIzl = 'V' ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslNab,
                    SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena) END)
                      / NULLIF(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS ProsNab
             FROM Razb s WHERE s.Sifra_OE = @Sifra_OE GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_gr
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
    AND (@ImeArtDel IS NULL OR a.ImeArt LIKE '%' || @ImeArtDel || '%')
    AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
) x
WHERE (@SiteArt = 'D' OR ImaStavki)
  AND (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
       OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0))
ORDER BY CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg WHEN 'L' THEN Lokacija ELSE '' END, Sifra_Art;
