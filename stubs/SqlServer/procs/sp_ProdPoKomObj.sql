-- Stand-in for SQL Server: procedure sp_ProdPoKomObj (IzvKomerc.ProdPoObjBrojn, a-prod_obj_brojn): sales
-- by the number of objects: per article, how many buyers' objects (buyer and object) bought it in the
-- period (AnalStavr, outgoing to buyers), its quantity and value, with the unit or units, articles,
-- buyer, group, subgroup and buyer type.
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       COUNT(DISTINCT a.Sifra_Kup || '/' || IFNULL(a.Sifra_Obj, 0)) AS BrojObj, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos
FROM AnalStavr a LEFT JOIN Komint m ON m.Sifra_Kup = a.Sifra_Kup
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1' AND a.Sifra_Kup IS NOT NULL
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@TipKup IS NULL OR m.TipKup = @TipKup)
  AND (@Sifra_Gr IS NULL OR ',' || @Sifra_Gr || ',' LIKE '%,' || a.Sifra_Gr || ',%')
  AND (@Sifra_Podg IS NULL OR ',' || @Sifra_Podg || ',' LIKE '%,' || a.Sifra_Podg || ',%')
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
