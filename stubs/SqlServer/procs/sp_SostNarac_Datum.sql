-- Stand-in for SQL Server: procedure sp_SostNarac_Datum, the stock at the open orders on a date
-- (a-zal_ponar "Ceni na datum", also with "Razbij", IzvMater.ZalihaPoNar): as sp_SoNar_zaliha_oe (the
-- same columns and order), from the open orders dated up to @Datum of the order group @Sifra_GrNar
-- (TipNarac.Sifra_GrNar; all when null) and the stock of unit @Sifra_OE (or the list @KoiOE) on that
-- day; with @RazbijSostav 'D' an ordered article that has a bill of material (Sostav) counts as its raw
-- materials. Besides the article filters of sp_SoNar_zaliha_oe: brand (@Sifra_Brand, KatArt.sifra_drg),
-- @KFLokacija (a location left out) and @Iskluci 'D' leaving out excluded articles; @Sifra_ZBrand (a
-- brand group) has no table here. @MoraKatSts and @Sifra_KatStatus are named only: ObrZatvNarZal
-- sends them, and no menu code opens it.
SELECT *, Zaliha - Naracano AS Ostanuva FROM (
  SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, p.Sifra_gr AS Sifra_Gr, a.Sifra_Podg AS Sifra_Podg,
         a.Lokacija AS Lokacija, n.Naracano,
         IFNULL((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) FROM Stavr s
                 WHERE s.Sifra_Art = a.Sifra_Art AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
                   AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%') AND (@Datum IS NULL OR date(s.Datum_Dok) <= date(@Datum))), 0) AS Zaliha
  FROM (SELECT CASE WHEN @RazbijSostav = 'D' THEN COALESCE(c.Sifra_Sur, st.Sifra_Art) ELSE st.Sifra_Art END AS Sifra_Art,
               SUM((st.Kolic - IFNULL(st.Realiz_Kolic, 0)) * CASE WHEN @RazbijSostav = 'D' AND c.Sifra_Sur IS NOT NULL THEN IFNULL(c.Ima_Kolic, 0) / COALESCE(NULLIF(c.Za_Kolku, 0), 1) ELSE 1 END) AS Naracano
        FROM Naracki na JOIN StaNaracki st ON st.NarID = na.NarID
        LEFT JOIN Sostav c ON c.Sifra_Art = st.Sifra_Art AND @RazbijSostav = 'D'
        LEFT JOIN TipNarac tn ON tn.Sifra_Nar = na.Sifra_nar
        WHERE IFNULL(na.Realiziran, 'N') <> 'D' AND IFNULL(st.Realiziran, 'N') <> 'D'
          AND (@Datum IS NULL OR date(na.Datum_nar) <= date(@Datum)) AND (@Sifra_GrNar IS NULL OR tn.Sifra_GrNar = @Sifra_GrNar)
          AND (@Sifra_OE IS NULL OR na.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || na.Sifra_oe || ',%')
        GROUP BY 1) n
  JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  WHERE (@Sifra_Od IS NULL OR a.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR a.Sifra_Art <= @Sifra_Do)
    AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@KFLokacija IS NULL OR IFNULL(a.Lokacija, '') <> @KFLokacija)
    AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand) AND (@Iskluci IS NULL OR @Iskluci <> 'D' OR IFNULL(a.Iskluci, 'N') <> 'D')
) x
WHERE @Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha - Naracano <> 0) OR (@Koi_Artikli = 'P' AND Zaliha - Naracano > 0)
   OR (@Koi_Artikli = 'N' AND Zaliha - Naracano < 0) OR (@Koi_Artikli = '0' AND Zaliha - Naracano = 0)
ORDER BY CASE @Tip_Podr WHEN 'A' THEN ImeArt WHEN 'G' THEN Sifra_Gr WHEN 'P' THEN Sifra_Podg WHEN 'L' THEN Lokacija ELSE '' END, Sifra_Art;
