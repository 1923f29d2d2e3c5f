-- Stand-in for SQL Server: procedure sp_zaliha_oe_Sum, the current stock without items (a-tekzal with
-- "Stavki" off, IzvMater.ZalihaTek): the stock of unit @Sifra_OE (the items, Stavr) summed per article
-- group and subgroup: inputs, outputs, stock and its value at the articles' prices (KatArt.MalCena,
-- else the last item's price; prices with tax, taken out when @SoDanok is 'N'). Filters on the
-- articles: range, supplier (@Kto), group, subgroup, location, @KFLokacija (excluded location), division,
-- @Drugo1..5, @Iskluci 'D' leaves out excluded articles; @Koi_Artikli keeps by each article's stock:
-- S not zero, P positive, N negative, 0 zero. @KDrugo1..5 (client classes) have nothing here to act on.
-- @Tip_Podr and @Sifra_Tar are not sent here: IzvMater.ZalihaTek sends them only with "Stavki" on, to the
-- procedure of the items.
SELECT Sifra_Gr, Ime_Gr, Sifra_Podg, Ime_Podg, COUNT(*) AS BrArt, SUM(Vlez) AS Vlez, SUM(Izlez) AS Izlez, SUM(Zaliha) AS Zaliha,
       ROUND(SUM(Vrednost), 2) AS Vrednost
FROM (
  SELECT a.Sifra_Art, p.Sifra_gr AS Sifra_Gr, g.Ime_Gr, a.Sifra_Podg AS Sifra_Podg, p.Ime_Podg,
         z.Vlez, z.Izlez, z.Vlez - z.Izlez AS Zaliha,
         (z.Vlez - z.Izlez) * COALESCE(NULLIF(a.MalCena, 0), z.PoslCena, 0)
           / CASE WHEN @SoDanok = 'N' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END AS Vrednost
  FROM KatArt a
  JOIN (SELECT s.Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
               (SELECT COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art AND s2.Sifra_OE = @Sifra_OE
                ORDER BY s2.Datum_Dok DESC, s2.DokID DESC LIMIT 1) AS PoslCena
        FROM Stavr s WHERE s.Sifra_OE = @Sifra_OE GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_gr
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
    AND (@KFLokacija IS NULL OR IFNULL(a.Lokacija, '') <> @KFLokacija) AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div)
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
    AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
) x
WHERE (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
       OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0))
GROUP BY Sifra_Podg
ORDER BY Sifra_Gr, Sifra_Podg;
