-- Stand-in for SQL Server: procedure sp_ZV_InternaRealizacija_Mesecna, the internal realization of
-- a month (a-intreal_mes, IzvKomerc.InterRealiz): the items of the internal document types
-- @TipDokProdInt (a list) per article (@VratiSto 'A') or its subgroup ('P'): quantity and value
-- (@SoDDV 'D' with tax) of the month @Mesec/@Godina and from January to that month, of the unit
-- @Sifra_OE or the units of the list @KoiOE, filtered by article range, the article's account
-- @Kto, group, subgroups (a list), tariff and location.
SELECT CASE WHEN @VratiSto = 'A' THEN a.Sifra_Art ELSE a.Sifra_Podg END AS Sifra,
       CASE WHEN @VratiSto = 'A' THEN a.ImeArt ELSE p.Ime_Podg END AS Ime,
       SUM(CASE WHEN strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic ELSE 0 END) AS Kolic,
       ROUND(SUM(CASE WHEN strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END), 2) AS Vrednost,
       SUM(s.Kolic) AS KumKolic,
       ROUND(SUM(s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS KumVrednost
FROM Stavr s
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE ',' || REPLACE(REPLACE(@TipDokProdInt, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%'
  AND strftime('%Y', s.Datum_Dok) + 0 = @Godina + 0 AND strftime('%m', s.Datum_Dok) + 0 <= @Mesec + 0
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.kto = @Kto)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (IFNULL(@Sifra_Podg, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
GROUP BY 1, 2
ORDER BY 1;
