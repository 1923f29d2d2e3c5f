-- Stand-in for SQL Server: procedure sp_Citaj_TekZaliha @Sifra_OE, @Celosen, @DanCenaOE: the
-- current stock of a unit (items of Stavr: in minus out) into the session's temporary table
-- ##TmpZal (Sifra_Art, KnigSost the book quantity, Cena, Vlez the quantity received), which
-- a-genpop reads and drops. @Celosen 'D' takes every article, else those with items;
-- @DanCenaOE 'D' the retail price, else the wholesale one; a-rpopis's @NabCena chooses instead the
-- catalogue's purchase price (K) or the average purchase price of the unit's receipts (P, and C: the
-- stock is today's); D (the price on a day) keeps the current one, as the stand-in keeps no history.
DROP TABLE IF EXISTS temp.[##TmpZal];
CREATE TEMP TABLE [##TmpZal] AS
SELECT k.Sifra_Art, IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) AS KnigSost,
       CASE WHEN @NabCena = 'K' THEN k.Nabavna
            WHEN @NabCena IN ('P', 'C') THEN COALESCE(ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena) END)
                 / NULLIF(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0), 4), k.Nabavna)
            WHEN @DanCenaOE = 'D' THEN k.MalCena ELSE k.DogCena END AS Cena,
       IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez
FROM KatArt k LEFT JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = @Sifra_OE
GROUP BY k.Sifra_Art
HAVING @Celosen = 'D' OR COUNT(s.Sifra_Art) > 0;
