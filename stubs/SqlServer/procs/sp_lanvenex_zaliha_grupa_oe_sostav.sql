-- Stand-in for SQL Server: procedure sp_lanvenex_zaliha_grupa_oe_sostav, the current stock of a group of
-- units broken down into components (a-tekzal with a unit group and "Razbij", IzvMater.GrOrgEd): as
-- sp_lanvenex_zaliha_grupa_oe, but each item of an article that has a bill of material (Sostav) counts
-- as its raw materials (Sifra_Sur, Ima_Kolic for Za_Kolku pieces) instead.
-- Filters on the articles: range (@Sifra_Od, @Sifra_Do), supplier (@Kto), group, subgroup, location,
-- @KFLokacija (a location left out), brand (@Sifra_Brand, KatArt.sifra_drg), division, @Drugo1..5,
-- @Iskluci 'D' leaving out excluded articles; @Koi_Artikli keeps by the stock: S or R not zero,
-- P positive, N negative, 0 or E zero; @Tip_Podr orders: A by name, G by group, P by subgroup,
-- otherwise by code. The client classes (@KDrugo1..7), @Sifra_ZBrand and the expiry range
-- (@Rok_Tra_Od/Do) have nothing here to act on.
WITH Razb AS (
  SELECT s.Sifra_OE, s.Sifra_Art, s.VlIzl, s.Kolic FROM Stavr s WHERE NOT EXISTS (SELECT 1 FROM Sostav c WHERE c.Sifra_Art = s.Sifra_Art)
  UNION ALL
  SELECT s.Sifra_OE, c.Sifra_Sur, s.VlIzl, s.Kolic * IFNULL(c.Ima_Kolic, 0) / COALESCE(NULLIF(c.Za_Kolku, 0), 1)
  FROM Stavr s JOIN Sostav c ON c.Sifra_Art = s.Sifra_Art
)
SELECT * FROM (
  SELECT z.Sifra_OE, o.ImeOrg, a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, p.Sifra_gr AS Sifra_Gr, a.Sifra_Podg AS Sifra_Podg,
         IFNULL(t.ProcOsn, 0) AS ProcOsn, z.Vlez, z.Izlez, z.Vlez - z.Izlez AS Zaliha,
         COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = z.Sifra_OE AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), NULLIF(a.Cena, 0), NULLIF(a.MalCena, 0), 0) AS Cena,
         ROUND((z.Vlez - z.Izlez) * COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = z.Sifra_OE AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), NULLIF(a.Cena, 0), NULLIF(a.MalCena, 0), 0), 2) AS Vrednost
  FROM (SELECT s.Sifra_OE, s.Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
               SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez
        FROM Razb s
        WHERE ',' || REPLACE(IFNULL(@Koi_OE, ''), ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%'
        GROUP BY s.Sifra_OE, s.Sifra_Art) z
  JOIN KatArt a ON a.Sifra_Art = z.Sifra_Art
  LEFT JOIN OrgEd o ON o.Sifra_OE = z.Sifra_OE
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
    AND (IFNULL(@KFLokacija, '') = '' OR IFNULL(a.Lokacija, '') <> @KFLokacija)
    AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand) AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div)
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
    AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
) x
WHERE @Koi_Artikli IS NULL OR (@Koi_Artikli IN ('S', 'R') AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
   OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli IN ('0', 'E') AND Zaliha = 0)
ORDER BY CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg ELSE '' END, Sifra_Art, Sifra_OE;
