-- Stand-in for SQL Server: procedure sp_ZV_Realizacija, the realization of a month split into
-- external (@TipDokProdExt) and internal (@TipDokProdInt) document types, lists of types
-- (a-zv_realizacija, IzvKomerc.InterRealiz): per article the quantity and value (without tax) of
-- the month @Mesec/@Godina and the quantity from January to that month, of the unit @Sifra_OE or
-- the units of the list @KoiOE, filtered by article range, the article's account @Kto, group,
-- subgroups (a list), tariff and location. @SoDDV and @VratiSto: the screen (IzvKomerc.InterRealiz)
-- sends them only to the monthly procedure (sp_ZV_InternaRealizacija_Mesecna), never here.
SELECT s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN e.Ext = 1 AND strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic ELSE 0 END) AS KolEkst,
       SUM(CASE WHEN e.Ext = 1 AND strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic * s.Cena ELSE 0 END) AS VredEkst,
       SUM(CASE WHEN e.Ext = 0 AND strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic ELSE 0 END) AS KolInt,
       SUM(CASE WHEN e.Ext = 0 AND strftime('%m', s.Datum_Dok) + 0 = @Mesec + 0 THEN s.Kolic * s.Cena ELSE 0 END) AS VredInt,
       SUM(CASE WHEN e.Ext = 1 THEN s.Kolic ELSE 0 END) AS KumKolEkst,
       SUM(CASE WHEN e.Ext = 0 THEN s.Kolic ELSE 0 END) AS KumKolInt
FROM Stavr s
JOIN (SELECT s2.DokID, CASE WHEN ',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%' THEN 1 ELSE 0 END AS Ext
      FROM Stavr s2
      WHERE ',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%'
         OR ',' || REPLACE(REPLACE(@TipDokProdInt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%') e ON e.DokID = s.DokID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE strftime('%Y', s.Datum_Dok) + 0 = @Godina + 0 AND strftime('%m', s.Datum_Dok) + 0 <= @Mesec + 0
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.kto = @Kto)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (IFNULL(@Sifra_Podg, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY s.Sifra_Art;
