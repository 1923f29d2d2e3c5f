-- Stand-in for SQL Server: procedure sp_SoNar_zaliha_oe, the stock at the open orders (a-zal_ponar,
-- IzvMater.ZalihaPoNar): per article ordered in the open (not realised) orders of the unit (@Sifra_OE,
-- or the list @KoiOE), the quantity still to deliver (Naracano), the stock in the unit @Sifra_OEZal
-- (the ordering unit when null) and what is left (Ostanuva). Filters: article range, supplier, group,
-- subgroup, tariff, location, brand @Sifra_Brand (KatArt.sifra_drg), the order group @Sifra_GrNar
-- (TipNarac.Sifra_GrNar); @Koi_Artikli S non-zero, P positive, N negative, 0 zero Ostanuva.
-- @Tip_Podr orders: A by name, G by group, P by subgroup, L by location, otherwise by code.
-- Named only: @Sifra_ZBrand (brand groups, not kept here) and @KFLokacija (the screen's "Kontra" box for
-- the location is hidden: always NULL).
SELECT *, Zaliha - Naracano AS Ostanuva FROM (
  SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, p.Sifra_gr AS Sifra_Gr, a.Sifra_Podg AS Sifra_Podg,
         a.Lokacija AS Lokacija, n.Naracano,
         IFNULL((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s
                 WHERE s.Sifra_Art = a.Sifra_Art AND s.Sifra_OE = IFNULL(@Sifra_OEZal, @Sifra_OE)), 0) AS Zaliha
  FROM (SELECT st.Sifra_Art, SUM(st.Kolic - IFNULL(st.Realiz_Kolic, 0)) AS Naracano
        FROM Naracki na JOIN StaNaracki st ON st.NarID = na.NarID LEFT JOIN TipNarac tn ON tn.Sifra_Nar = na.Sifra_nar
        WHERE IFNULL(na.Realiziran, 'N') <> 'D' AND IFNULL(st.Realiziran, 'N') <> 'D' AND (@Sifra_GrNar IS NULL OR tn.Sifra_GrNar = @Sifra_GrNar)
          AND (@Sifra_OE IS NULL OR na.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || na.Sifra_oe || ',%')
        GROUP BY st.Sifra_Art) n
  JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
) x
WHERE @Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha - Naracano <> 0) OR (@Koi_Artikli = 'P' AND Zaliha - Naracano > 0)
   OR (@Koi_Artikli = 'N' AND Zaliha - Naracano < 0) OR (@Koi_Artikli = '0' AND Zaliha - Naracano = 0)
ORDER BY CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg WHEN 'L' THEN Lokacija ELSE '' END, Sifra_Art;
