-- Stand-in for SQL Server: procedure sp_lanvenex_zaliha_oe_stil (IzvMater.Cenovnik, the price list
-- a-cenovnik with "Po stilovi" ticked, Konfig DaliStil D; the report crCenovnikStil): the rows of
-- sp_lanvenex_zaliha_oe for unit @Sifra_OE (per article its inputs, outputs and stock from Stavr, its
-- prices from KatArt and the stock's value; the same article filters with the subgroup's start
-- @PocnuvaSo/@KolkuMesta, brand, brand group and Drugo1..5, @Koi_Artikli, @Iskluci, @SiteArt;
-- @SoPodgrupi only names the layout) with each article's style (with DaliStil the article's
-- second alternative name, KatArt.Alt_Ime2, holds the style's code; its name from Stil), by style
-- and then by @Tip_Podr.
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
         IFNULL(a.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(a.RokTraDen, 0) AS RokTraDen, IFNULL(a.VoPDA, '') AS VoPDA,
         IFNULL(a.Alt_Ime2, '') AS Sifra_Stil, IFNULL(st.ImeStil, '') AS ImeStil
  FROM KatArt a
  LEFT JOIN (SELECT s.Sifra_Art,
                    SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
                    SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
                    (SELECT COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND s2.Sifra_OE = @Sifra_OE
                     ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslCena,
                    (SELECT COALESCE(NULLIF(s2.NabCena, 0), NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND s2.Sifra_OE = @Sifra_OE
                     AND s2.VlIzl = 'V' ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslNab,
                    SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena) END)
                      / NULLIF(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS ProsNab
             FROM Stavr s WHERE s.Sifra_OE = @Sifra_OE GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_gr
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  LEFT JOIN Stil st ON st.Sifra_Stil = a.Alt_Ime2
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR (IFNULL(@PocnuvaSo, 'N') = 'D'
         AND substr(a.Sifra_Podg, 1, CAST(@KolkuMesta AS INT)) = substr(@Sifra_Podg, 1, CAST(@KolkuMesta AS INT)))
         OR (IFNULL(@PocnuvaSo, 'N') <> 'D' AND a.Sifra_Podg = @Sifra_Podg))
    AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Sifra_Brand IS NULL OR CAST(a.Sifra_Drg AS INTEGER) = CAST(@Sifra_Brand AS INTEGER))
    AND (@Sifra_ZBrand IS NULL OR CAST(a.Sifra_Drg AS INTEGER) IN (SELECT Sifra_Drg FROM DrgPodel WHERE CAST(Sifra_drg1 AS INTEGER) = CAST(@Sifra_ZBrand AS INTEGER)))
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
    AND (@ImeArtDel IS NULL OR a.ImeArt LIKE '%' || @ImeArtDel || '%')
    AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
) x
WHERE (@SiteArt = 'D' OR ImaStavki)
  AND (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
       OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0))
ORDER BY Sifra_Stil, CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg WHEN 'L' THEN Lokacija ELSE '' END, Sifra_Art;
