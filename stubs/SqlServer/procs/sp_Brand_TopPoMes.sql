-- Stand-in for SQL Server: procedure sp_Brand_TopPoMes (IzvKomerc.BrandTopPoMes: a-brand_pomes,
-- a-top_pod2): the value of what went out of the units (document items VlIzl I, of document type
-- @TipDokProd if given) from @Datum_Od to @Datum_Do, month by month (M01 .. M12) with the total
-- quantity and value, by @PoZbirenBrand: B or Z brand (KatArt.Sifra_drg), G group, P subgroup,
-- A article, M town, K buyer; filtered by unit, articles, buyers, brands, supplier (@Kto), group,
-- subgroup; in the order @Podred (A name, otherwise code), the first @Kolku.
SELECT CASE @PoZbirenBrand WHEN 'G' THEN p.Sifra_Gr WHEN 'P' THEN k.Sifra_Podg WHEN 'A' THEN k.Sifra_Art
            WHEN 'M' THEN m.Sifra_Grad WHEN 'K' THEN m.Sifra_Kup ELSE k.Sifra_drg END AS Sifra,
       COALESCE(CASE @PoZbirenBrand WHEN 'G' THEN g.Ime_Gr WHEN 'P' THEN p.Ime_Podg WHEN 'A' THEN k.ImeArt
            WHEN 'M' THEN gr.ImeGrad WHEN 'K' THEN m.ImeKup ELSE b.Ime END, '') AS Ime,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '01' THEN v.Vred ELSE 0 END), 2) AS M01,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '02' THEN v.Vred ELSE 0 END), 2) AS M02,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '03' THEN v.Vred ELSE 0 END), 2) AS M03,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '04' THEN v.Vred ELSE 0 END), 2) AS M04,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '05' THEN v.Vred ELSE 0 END), 2) AS M05,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '06' THEN v.Vred ELSE 0 END), 2) AS M06,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '07' THEN v.Vred ELSE 0 END), 2) AS M07,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '08' THEN v.Vred ELSE 0 END), 2) AS M08,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '09' THEN v.Vred ELSE 0 END), 2) AS M09,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '10' THEN v.Vred ELSE 0 END), 2) AS M10,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '11' THEN v.Vred ELSE 0 END), 2) AS M11,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '12' THEN v.Vred ELSE 0 END), 2) AS M12,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(v.Vred), 2) AS Vrednost
FROM Stavr s
JOIN (SELECT s2.rowid AS rid, s2.Kolic * COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) * (1 - COALESCE(s2.Uces, 0) / 100.0)
             / CASE WHEN s2.DanDokCena = 'D' THEN 1 + COALESCE(s2.POsn, 0) / 100.0 ELSE 1 END AS Vred FROM Stavr s2) v ON v.rid = s.rowid
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
LEFT JOIN DrgPodel b ON b.Sifra_Drg = k.Sifra_drg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
LEFT JOIN Grad gr ON gr.Sifra_Grad = m.Sifra_Grad
WHERE s.VlIzl = 'I'
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Brand_Od IS NULL OR k.Sifra_drg >= @Sifra_Brand_Od) AND (@Sifra_Brand_Do IS NULL OR k.Sifra_drg <= @Sifra_Brand_Do)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
GROUP BY 1
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Sifra
LIMIT COALESCE(@Kolku, -1);
