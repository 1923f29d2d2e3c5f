-- Stand-in for SQL Server: procedure sp_Zaliha_DveBazi (IzvMater.ZalParBaza, a-tekzal with parallel
-- companies ticked in "Paralelni firmi": @Baza2 the first, @Baza3 the second ticked database): per
-- article the stock from the items (Stavr) of unit @Sifra_OE (or the units of group @KoiOE) dated up
-- to @Datum (all when null) in this database, wtrg (Zaliha1), in @Baza2 (Zaliha2) and in @Baza3
-- (Zaliha3), their sum (Zaliha), the price chosen (@DanMalCena etc.: the sales price, else the
-- article's last price) and the value; article range @Sifra_Art_Od to @Sifra_Art_Do (@PocnuvaSo D:
-- the codes starting with @Sifra_Art_Od), account @Kto, group, subgroup, location, tax rate, the
-- excluded articles left out with @Iskluci D, the other attributes @Drugo1..5; @Koi_Artikli S
-- (stock not 0), P (above 0), N (below 0); order @Podred A by name, else by code. The stand-in keeps
-- one database: @Baza2 and @Baza3 count only when they name wtrg; KatArt keeps no brand, so
-- @Sifra_Brand and @Sifra_ZBrand filter nothing.
SELECT * FROM (
  SELECT a.Sifra_Art, a.ImeArt, a.EdMera, p.Sifra_gr AS Sifra_Gr, a.Sifra_Podg, a.Sifra_Tar, a.Lokacija,
         IFNULL(z.Zaliha, 0) AS Zaliha1,
         CASE WHEN lower(@Baza2) = 'wtrg' THEN IFNULL(z.Zaliha, 0) ELSE 0 END AS Zaliha2,
         CASE WHEN lower(@Baza3) = 'wtrg' THEN IFNULL(z.Zaliha, 0) ELSE 0 END AS Zaliha3,
         IFNULL(z.Zaliha, 0) * (1 + IFNULL(lower(@Baza2) = 'wtrg', 0) + IFNULL(lower(@Baza3) = 'wtrg', 0)) AS Zaliha,
         COALESCE(NULLIF(a.MalCena, 0), z.PoslCena, 0) AS Cena,
         ROUND(IFNULL(z.Zaliha, 0) * (1 + IFNULL(lower(@Baza2) = 'wtrg', 0) + IFNULL(lower(@Baza3) = 'wtrg', 0)) * COALESCE(NULLIF(a.MalCena, 0), z.PoslCena, 0), 2) AS Vrednost
  FROM KatArt a
  JOIN (SELECT s.Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END) AS Zaliha,
               (SELECT COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) FROM Stavr s2 WHERE s2.Sifra_Art = s.Sifra_Art
                  AND (@Datum IS NULL OR date(s2.Datum_Dok) <= date(@Datum)) ORDER BY s2.Datum_Dok DESC LIMIT 1) AS PoslCena
        FROM Stavr s
        WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
          AND (@Datum IS NULL OR date(s.Datum_Dok) <= date(@Datum))
        GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  WHERE (@Sifra_Art_Od IS NULL OR (@PocnuvaSo = 'D' AND a.Sifra_Art LIKE @Sifra_Art_Od || '%')
         OR (COALESCE(@PocnuvaSo, 'N') <> 'D' AND a.Sifra_Art >= @Sifra_Art_Od))
    AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
    AND (COALESCE(@Iskluci, 'N') <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
) x
WHERE (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
       OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0))
ORDER BY CASE WHEN @Podred = 'A' THEN ImeArt ELSE '' END, Sifra_Art;
