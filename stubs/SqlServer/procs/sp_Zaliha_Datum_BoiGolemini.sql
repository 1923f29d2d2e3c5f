-- Stand-in for SQL Server: procedure sp_Zaliha_Datum_BoiGolemini (a-zal-pelvelin, PodgZalPoPelveLin: the
-- report IzvMater.ZalArtPelveLin and, with "labels" ticked, PecEtik2's labels by stock): the stock by
-- article, colour and size of unit @Sifra_OE or of the units of group @KoiOE (SGrOrg), up to @Datum
-- (NULL: all items), of articles @Sifra_Art_Od to @Sifra_Art_Do and subgroup @Sifra_Podg; @KoiArt 'R'
-- keeps the stock other than 0, 'N' below, 'P' above, 'E' equal to 0, else all articles with items. The
-- stand-in's items (Stavr) keep no colour or size (as sp_Citaj_ZalihaPelveLin), so each article stands
-- under a blank one, its own code as the sub-code, and a colour @Sifra_Boja or size @Sifra_Velic asked
-- for finds none.
SELECT k.Sifra_Art, k.ImeArt, k.EdMera, k.Sifra_Art AS Sifra_PodSif_Art, k.Sifra_Podg,
       NULL AS Sifra_Boja, '' AS ImeBoja, NULL AS Sifra_Velic, '' AS ImeVelic, IFNULL(k.DeklArt, '') AS DeklArt,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, k.MalCena AS Cena
FROM Stavr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum IS NULL OR date(s.Datum_Dok) <= date(@Datum))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND @Sifra_Boja IS NULL AND @Sifra_Velic IS NULL
GROUP BY k.Sifra_Art
HAVING CASE @KoiArt WHEN 'R' THEN Zaliha <> 0 WHEN 'N' THEN Zaliha < 0 WHEN 'P' THEN Zaliha > 0 WHEN 'E' THEN Zaliha = 0 ELSE 1 END
ORDER BY k.Sifra_Art;
