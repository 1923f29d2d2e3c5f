-- Stand-in for SQL Server: procedure sp_lanvenex_zaliha_oe_esl, the articles of unit @Sifra_OE that
-- carry an electronic label (ElekLabeli; a-zal-elek-labeli, UnvMater.ElekLabeliZal): per article its
-- names, barcode (Nomen), packing, tax rate, its prices from the catalog (Cena the unit's current price:
-- its price change saved last, RazlCeni, else KatArt.Cena, with tax as the unit's OrgEd.CeniSoDanok says;
-- else the retail price or the last item's price, with tax: DanCena 'D'), its stock from the stored items (Stavr) and
-- the label's address (IDLabela). Filters: @Koi_Artikli S non-zero, P positive, N negative stock;
-- the article range, supplier (@Kto), group, subgroup and location. By code: @Tip_Podr, its only
-- caller's order, is always S (by code).
SELECT * FROM (
  SELECT a.Sifra_Art, IFNULL(a.Nom, '') AS Nomen, a.ImeArt, IFNULL(a.ImeArt2, '') AS ImeArt2,
         IFNULL(NULLIF(a.ImaKomerc, 0), 1) AS ImaKomerc, IFNULL(a.ImaBroevi, 0) AS ImaBroevi, IFNULL(t.ProcOsn, 0) AS ProcOsn,
         IFNULL(a.DeklArt, '') AS DeklArt, IFNULL(a.Alt_Ime, '') AS Alt_ime, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
         IFNULL(a.Alt_Ime2, '') AS Alt_ime2, '' AS Ime_3, '' AS Ime_4, IFNULL(a.RokTraDen, 0) AS RokTraDen, IFNULL(a.VoPDA, '') AS VoPDA,
         COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0), NULLIF(a.MalCena, 0),
                  (SELECT COALESCE(NULLIF(s.DokCena, 0), s.Cena) FROM Stavr s WHERE s.Sifra_Art = a.Sifra_Art AND s.Sifra_OE = e.Sifra_OE
                   ORDER BY s.Datum_Dok DESC, s.DokID DESC LIMIT 1), 0) AS Cena,
         CASE WHEN COALESCE(rc.KrajnaCena, NULLIF(a.Cena, 0)) IS NULL THEN 'D'
              ELSE IFNULL((SELECT o.CeniSoDanok FROM OrgEd o WHERE o.Sifra_OE = e.Sifra_OE), 'D') END AS DanCena,
         IFNULL(a.DogCena, 0) AS DogCena, IFNULL(a.MalCena, 0) AS MalCena, IFNULL(a.GotCena, 0) AS GotCena, IFNULL(a.SpeCena, 0) AS SpeCena,
         (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
          WHERE s.Sifra_Art = a.Sifra_Art AND s.Sifra_OE = e.Sifra_OE) AS Zaliha,
         e.AdrTaggy AS IDLabela
  FROM ElekLabeli e JOIN KatArt a ON a.Sifra_Art = e.Sifra_Art
  LEFT JOIN RazlCeni rc ON rc.RDokID = (SELECT r.RDokID FROM RazlCeni r WHERE r.Sifra_OE = e.Sifra_OE AND r.Sifra_Art = a.Sifra_Art
          ORDER BY r.RDokID DESC LIMIT 1)
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE e.Sifra_OE = CAST(@Sifra_OE AS INTEGER)
    AND (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
) x
WHERE @Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
      OR (@Koi_Artikli = 'N' AND Zaliha < 0)
ORDER BY Sifra_Art;
