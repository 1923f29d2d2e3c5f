-- Stand-in for SQL Server: procedure sp_ZV_ZalihaPoMeseci, the stock by month of a year
-- (a-zv_zalpomes, IzvKomerc.ZV_Zaliha_Proiz_PoMes): for each article (@VratiSto 'A') or its
-- subgroup ('P') the quantity in stock (items of Stavr, in less out) at the end of each month
-- M01..M12 of @Godina, in the unit @Sifra_OE or the units of the list @KoiOE, filtered by article
-- range, supplier account @Kto (the article's), group, subgroups (a list), tariff and location.
SELECT CASE WHEN @VratiSto = 'A' THEN a.Sifra_Art ELSE a.Sifra_Podg END AS Sifra,
       CASE WHEN @VratiSto = 'A' THEN a.ImeArt ELSE p.Ime_Podg END AS Ime,
       CASE WHEN @VratiSto = 'A' THEN a.EdMera ELSE '' END AS EdMera,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-02-01') THEN z.Kol ELSE 0 END) AS M01,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-03-01') THEN z.Kol ELSE 0 END) AS M02,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-04-01') THEN z.Kol ELSE 0 END) AS M03,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-05-01') THEN z.Kol ELSE 0 END) AS M04,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-06-01') THEN z.Kol ELSE 0 END) AS M05,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-07-01') THEN z.Kol ELSE 0 END) AS M06,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-08-01') THEN z.Kol ELSE 0 END) AS M07,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-09-01') THEN z.Kol ELSE 0 END) AS M08,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-10-01') THEN z.Kol ELSE 0 END) AS M09,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-11-01') THEN z.Kol ELSE 0 END) AS M10,
       SUM(CASE WHEN s.Datum_Dok < date(@Godina || '-12-01') THEN z.Kol ELSE 0 END) AS M11,
       SUM(CASE WHEN s.Datum_Dok < date((@Godina + 1) || '-01-01') THEN z.Kol ELSE 0 END) AS M12
FROM Stavr s
JOIN (SELECT DokID, CASE WHEN VlIzl = 'V' THEN Kolic ELSE -Kolic END AS Kol FROM Stavr) z ON z.DokID = s.DokID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND s.Datum_Dok < date((@Godina + 1) || '-01-01')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.kto = @Kto)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (IFNULL(@Sifra_Podg, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
GROUP BY 1, 2, 3
ORDER BY 1;
