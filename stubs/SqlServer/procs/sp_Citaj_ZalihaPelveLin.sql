-- Stand-in for SQL Server: procedure sp_Citaj_ZalihaPelveLin @Sifra_OE, @Celosen, @DanCenaOE, @Datum,
-- @CenaNaDat (a-rpopis with Konfig daliboivel 'D', ObrKnizPopis.ZemiZaliha): the stock of a unit on a day
-- by article, colour and size into the session's temporary table ##TmpZal, which sp_Citaj_PopZal reads
-- and the screen drops. The stand-in's items (Stavr) keep no colour or size, so each article's stock
-- (items up to @Datum, in minus out) stands under a blank colour and size; @Celosen 'D' takes every
-- article, else those with items; @DanCenaOE 'D' the retail price, else the wholesale one.
DROP TABLE IF EXISTS temp.[##TmpZal];
CREATE TEMP TABLE [##TmpZal] AS
SELECT k.Sifra_Art, '' AS Sifra_Boja, '' AS Sifra_Velic,
       IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) AS KnigSost,
       CASE WHEN @DanCenaOE = 'D' THEN k.MalCena ELSE k.DogCena END AS Cena,
       IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez
FROM KatArt k LEFT JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @Sifra_OE AND date(s.Datum_Dok) <= date(@Datum)
GROUP BY k.Sifra_Art
HAVING @Celosen = 'D' OR COUNT(s.Sifra_Art) > 0;
