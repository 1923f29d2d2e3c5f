-- Stand-in for SQL Server: procedure sp_ZV_Fakturirano, the sales by article and month of a year's
-- period split into external (@TipDokProdExt) and internal (@TipDokProdInt) document types, lists
-- of types (a-prodZV_ekst_int, IzvKomerc.ProdPoMesEkstInt): quantity and value (@SoDDV 'D' with
-- tax) of each, filtered by unit (or the list @KoiOE), article range, group, subgroups, tariff.
SELECT s.Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Podg, CAST(strftime('%m', s.Datum_Dok) AS INT) AS Mesec,
       SUM(CASE WHEN e.Ext = 1 THEN s.Kolic ELSE 0 END) AS KolEkst,
       SUM(CASE WHEN e.Ext = 1 THEN s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END) AS VredEkst,
       SUM(CASE WHEN e.Ext = 0 THEN s.Kolic ELSE 0 END) AS KolInt,
       SUM(CASE WHEN e.Ext = 0 THEN s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END) AS VredInt
FROM Stavr s
JOIN (SELECT s2.DokID, CASE WHEN ',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%' THEN 1 ELSE 0 END AS Ext
      FROM Stavr s2
      WHERE ',' || REPLACE(REPLACE(@TipDokProdExt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%'
         OR ',' || REPLACE(REPLACE(@TipDokProdInt, ' ', ''), '''', '') || ',' LIKE '%,' || s2.Sifra_Dok || ',%') e ON e.DokID = s.DokID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_od IS NULL OR s.Datum_Dok >= date(@Datum_od)) AND (@Datum_do IS NULL OR s.Datum_Dok < date(@Datum_do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (IFNULL(@Sifra_Podg, '') = '' OR ',' || REPLACE(REPLACE(@Sifra_Podg, ' ', ''), '''', '') || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Podg, Mesec
ORDER BY s.Sifra_Art, Mesec;
