-- Stand-in for SQL Server: procedure sp_ProdazbaPoArtHierarhii, sales by article hierarchy and
-- buyer (IzvKomerc.PoArtHierarhii: a-mes_kanali @KojIzv 'K', a-mes_trade 'T', a-mes_area 'R',
-- a-sol 'P'). One row per article hierarchy (Sifra_Red: the article's Sifra_KHier, else its
-- subgroup; for 'K' and 'R' Sifra_Red is the subgroup's group and Sifra_Red_2 / Ime_Red_2 the
-- subgroup, the rows the report lists under it; for 'P' Sifra_Red_2 / Ime_Red_2 the article,
-- only the @TopKolku best sold (quantity) from @Datum_TopOd to @Datum_TopDo when given;
-- otherwise Sifra_Red_2 = Sifra_Red) and column (Sifra_Kolona: the buyer's kind Sifra_Tip for 'K',
-- its type TipKup for 'T', its region Sifra_reg for 'R', the buyer for 'P') of the items sold
-- (Stavr 'I') in the unit @Sifra_OE or the units of @KoiOE: TekPromet from @Datum_Od to
-- @Datum_Do, KumulPromet from 1 January to @Datum_Do, PrethGod* the same a year earlier,
-- Proc* the change in %; for 'P' only the cells sold in the period. The measure @PrikaziSto: K quantity, V value, P packages (imakomerc),
-- L litres (Volumen), otherwise weight (tezina). Filters: articles, buyers, group, subgroup,
-- location, type, regions, salesman, brand (sifra_drg), Drugo1..5. @Koi_Iminja 'A' ("alt. ime"):
-- the alternative names of the hierarchy, article, buyer kind and buyer where they have one.
SELECT Sifra_Red, Ime_Red, Sifra_Red_2, Ime_Red_2, Sifra_Kolona, Ime_Kolona,
       SUM(CASE WHEN Datum >= date(@Datum_Od) THEN Mera ELSE 0 END) AS TekPromet,
       SUM(CASE WHEN Datum >= strftime('%Y-01-01', @Datum_Do) THEN Mera ELSE 0 END) AS KumulPromet,
       SUM(CASE WHEN Datum < strftime('%Y-01-01', @Datum_Do) AND Datum >= date(@Datum_Od, '-1 year')
                 AND Datum < date(@Datum_Do, '-1 year', '+1 day') THEN Mera ELSE 0 END) AS PrethGodTekPromet,
       SUM(CASE WHEN Datum < strftime('%Y-01-01', @Datum_Do) AND Datum >= strftime('%Y-01-01', @Datum_Do, '-1 year')
                 AND Datum < date(@Datum_Do, '-1 year', '+1 day') THEN Mera ELSE 0 END) AS PrethGodKumulPromet,
       0 AS ProcTekPromet, 0 AS ProcKumulPromet
FROM (
  SELECT date(s.Datum_Dok) AS Datum,
         CASE WHEN @KojIzv IN ('K', 'R') THEN p.Sifra_Gr ELSE COALESCE(a.Sifra_KHier, a.Sifra_Podg) END AS Sifra_Red,
         CASE WHEN @KojIzv IN ('K', 'R') THEN COALESCE(gr.Ime_Gr, '') ELSE COALESCE(CASE WHEN @Koi_Iminja = 'A' THEN NULLIF(h.Alt_ImeKHier, '') END, h.Ime_KHier, p.Ime_Podg, '') END AS Ime_Red,
         CASE WHEN @KojIzv = 'P' THEN a.Sifra_Art ELSE COALESCE(a.Sifra_KHier, a.Sifra_Podg) END AS Sifra_Red_2,
         CASE WHEN @KojIzv = 'P' THEN COALESCE(CASE WHEN @Koi_Iminja = 'A' THEN NULLIF(a.alt_ime, '') END, a.ImeArt)
              ELSE COALESCE(CASE WHEN @Koi_Iminja = 'A' THEN NULLIF(h.Alt_ImeKHier, '') END, h.Ime_KHier, p.Ime_Podg, '') END AS Ime_Red_2,
         CASE @KojIzv WHEN 'K' THEN k.Sifra_Tip WHEN 'T' THEN k.TipKup WHEN 'R' THEN k.Sifra_reg ELSE k.Sifra_Kup END AS Sifra_Kolona,
         COALESCE(CASE @KojIzv WHEN 'K' THEN COALESCE(CASE WHEN @Koi_Iminja = 'A' THEN NULLIF(tk.Alt_ImeTip, '') END, tk.ImeTip) WHEN 'T' THEN g.ImeTipKup
                  WHEN 'R' THEN rg.ImeRegion ELSE COALESCE(CASE WHEN @Koi_Iminja = 'A' THEN NULLIF(k.Alt_ImeKup, '') END, k.ImeKup) END, '') AS Ime_Kolona,
         s.Kolic * CASE @PrikaziSto WHEN 'K' THEN 1 WHEN 'V' THEN s.Cena
                   WHEN 'P' THEN 1.0 / NULLIF(a.imakomerc, 0) WHEN 'L' THEN a.Volumen ELSE a.tezina END AS Mera
  FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg LEFT JOIN Grupi gr ON gr.Sifra_Gr = p.Sifra_Gr LEFT JOIN KatHier h ON h.Sifra_KHier = a.Sifra_KHier
  LEFT JOIN TipKomint tk ON tk.Sifra_Tip = k.Sifra_Tip LEFT JOIN Gtipkup g ON g.TipKup = k.TipKup
  LEFT JOIN GRegion rg ON rg.Sifra_Reg = k.Sifra_reg
  WHERE s.VlIzl = 'I'
    AND s.Datum_Dok >= strftime('%Y-01-01', @Datum_Do, '-1 year') AND s.Datum_Dok < date(@Datum_Do, '+1 day')
    AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
    AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
    AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
    AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
    AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
    AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
    AND (@Tipkup IS NULL OR k.TipKup = @Tipkup)
    AND (@Koi_Regioni IS NULL OR ',' || REPLACE(REPLACE(@Koi_Regioni, ' ', ''), '''', '') || ',' LIKE '%,' || k.Sifra_reg || ',%')
    AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = @Sifra_Pat)
    AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
    AND (@Sif_KHierLike IS NULL OR a.Sifra_KHier LIKE @Sif_KHierLike || '%')
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2)
    AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4)
    AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
    AND (@KojIzv <> 'P' OR @TopKolku IS NULL OR s.Sifra_Art IN (
         SELECT t.Sifra_Art FROM Stavr t WHERE t.VlIzl = 'I' AND t.Sifra_OE = COALESCE(@Sifra_OE, t.Sifra_OE)
            AND t.Datum_Dok >= date(COALESCE(@Datum_TopOd, @Datum_Od)) AND t.Datum_Dok < date(COALESCE(@Datum_TopDo, @Datum_Do), '+1 day')
         GROUP BY t.Sifra_Art ORDER BY SUM(t.Kolic) DESC LIMIT @TopKolku))
) x
GROUP BY Sifra_Red, Ime_Red, Sifra_Red_2, Ime_Red_2, Sifra_Kolona, Ime_Kolona
HAVING @KojIzv <> 'P' OR TekPromet <> 0
ORDER BY Sifra_Red, Sifra_Red_2, Sifra_Kolona;
