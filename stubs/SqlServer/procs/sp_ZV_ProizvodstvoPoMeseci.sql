-- Stand-in for SQL Server: procedure sp_ZV_ProizvodstvoPoMeseci, the production by month of a year
-- (a-zv_proizpomes, IzvKomerc.ZV_Zaliha_Proiz_PoMes): for each finished product (KatArt.MKProiz
-- 'G') by article (@VratiSto 'A') or subgroup ('P'), the quantity taken in (items of Stavr, VlIzl
-- 'V') in each month M01..M12 of @Godina, in the unit @Sifra_OE or the units of the list @KoiOE
-- (neither: all units), filtered by article range, account @Kto, group, subgroups (a list),
-- tariff and location.
SELECT CASE WHEN @VratiSto = 'A' THEN a.Sifra_Art ELSE a.Sifra_Podg END AS Sifra,
       CASE WHEN @VratiSto = 'A' THEN a.ImeArt ELSE p.Ime_Podg END AS Ime,
       CASE WHEN @VratiSto = 'A' THEN a.EdMera ELSE '' END AS EdMera,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '01' THEN s.Kolic ELSE 0 END) AS M01,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '02' THEN s.Kolic ELSE 0 END) AS M02,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '03' THEN s.Kolic ELSE 0 END) AS M03,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '04' THEN s.Kolic ELSE 0 END) AS M04,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '05' THEN s.Kolic ELSE 0 END) AS M05,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '06' THEN s.Kolic ELSE 0 END) AS M06,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '07' THEN s.Kolic ELSE 0 END) AS M07,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '08' THEN s.Kolic ELSE 0 END) AS M08,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '09' THEN s.Kolic ELSE 0 END) AS M09,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '10' THEN s.Kolic ELSE 0 END) AS M10,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '11' THEN s.Kolic ELSE 0 END) AS M11,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) = '12' THEN s.Kolic ELSE 0 END) AS M12,
       SUM(s.Kolic) AS Vkupno
FROM Stavr s
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE s.VlIzl = 'V' AND a.MKProiz = 'G' AND strftime('%Y', s.Datum_Dok) + 0 = @Godina + 0
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.kto = @Kto)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (IFNULL(@Sifra_Podg, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
GROUP BY 1, 2, 3
ORDER BY 1;
