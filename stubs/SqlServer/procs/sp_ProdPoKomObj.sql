-- Stand-in for SQL Server: procedure sp_ProdPoKomObj (IzvKomerc.ProdPoObjBrojn, a-prod_obj_brojn): sales
-- by the number of objects: per article, how many buyers' objects (buyer and object) bought it in the
-- period (AnalStavr, outgoing to buyers; @PoKojDatum V: by the date the document was entered), its
-- quantity and value, with the unit or units, articles (range, brand @Sifra_Brand, @Lokacija, marks
-- @Drugo1..5), buyer, group, subgroup, buyer type, the buyers' marks @KDrugo1..5 and towns
-- @Koi_Gradovi; @RazbijSostav D counts an article with a bill of material (Sostav) as its materials
-- (its value shared by their quantities). @KojIzv (A quantity and value, V value) chooses the layout only.
SELECT COALESCE(c.Sifra_Sur, a.Sifra_Art) AS Sifra_Art, MIN(COALESCE(ks.ImeArt, a.ImeArt)) AS ImeArt, MIN(COALESCE(ks.EdMera, a.EdMera)) AS EdMera,
       COUNT(DISTINCT a.Sifra_Kup || '/' || IFNULL(a.Sifra_Obj, 0)) AS BrojObj,
       SUM(a.Kolic * COALESCE(c.Ima_Kolic * 1.0 / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1)) AS Kolic,
       SUM(a.Iznos * COALESCE(c.Ima_Kolic * 1.0 / NULLIF(c.Vkupno, 0), 1)) AS Iznos
FROM AnalStavr a LEFT JOIN Komint m ON m.Sifra_Kup = a.Sifra_Kup LEFT JOIN KatArt k ON k.Sifra_Art = a.Sifra_Art
LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                  (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
           FROM Sostav c0) c ON @RazbijSostav = 'D' AND c.Sifra_Art = a.Sifra_Art
LEFT JOIN KatArt ks ON ks.Sifra_Art = c.Sifra_Sur
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1' AND a.Sifra_Kup IS NOT NULL
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN a.Datum_Vnes ELSE a.Datum_Dok END >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN a.Datum_Vnes ELSE a.Datum_Dok END < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@TipKup IS NULL OR m.TipKup = @TipKup)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
  AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand) AND (@Lokacija IS NULL OR k.Lokacija = @Lokacija)
  AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5)
  AND (@KDrugo1 IS NULL OR m.Kdrugo1 = @KDrugo1) AND (@KDrugo2 IS NULL OR m.Kdrugo2 = @KDrugo2) AND (@KDrugo3 IS NULL OR m.Kdrugo3 = @KDrugo3)
  AND (@KDrugo4 IS NULL OR m.Kdrugo4 = @KDrugo4) AND (@KDrugo5 IS NULL OR m.Kdrugo5 = @KDrugo5)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
GROUP BY COALESCE(c.Sifra_Sur, a.Sifra_Art)
ORDER BY 1;
