-- Stand-in for SQL Server: procedure sp_Citaj_ZalihaNaDat @Sifra_OE, @Celosen, @DanCenaOE, @Datum,
-- @CenaNaDat: as sp_Citaj_TekZaliha, the stock of a unit on a day (items of Stavr up to @Datum)
-- into the session's temporary table ##TmpZal; the price is the article's (no price history).
DROP TABLE IF EXISTS temp.[##TmpZal];
CREATE TEMP TABLE [##TmpZal] AS
SELECT k.Sifra_Art, IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) AS KnigSost,
       CASE WHEN @DanCenaOE = 'D' THEN k.MalCena ELSE k.DogCena END AS Cena,
       IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez
FROM KatArt k LEFT JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @Sifra_OE AND date(s.Datum_Dok) <= date(@Datum)
GROUP BY k.Sifra_Art
HAVING @Celosen = 'D' OR COUNT(s.Sifra_Art) > 0;
