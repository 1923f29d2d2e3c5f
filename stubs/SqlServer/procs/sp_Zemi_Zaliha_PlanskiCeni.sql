-- Stand-in for SQL Server: procedure sp_Zemi_Zaliha_PlanskiCeni @Sifra_oe, @Datum (MaskRazlProd
-- "Prevzemi", a-vnes_razlprod): the unit's articles in stock on @Datum (items of Stavr up to that
-- day) that have a planned price of a group of units holding the unit (CeniPlanski, SGrOrg) valid
-- on @Datum: NovaCena that price, PrethCena the planned price before it (the article's retail
-- price when there is none), with name, unit of measure and quantity.
WITH z AS (
    SELECT Sifra_Art, SUM(CASE WHEN VlIzl = 'V' THEN Kolic ELSE -Kolic END) AS Kolicina
    FROM Stavr WHERE Sifra_OE = @Sifra_oe AND date(Datum_Dok) <= date(@Datum)
    GROUP BY Sifra_Art HAVING SUM(CASE WHEN VlIzl = 'V' THEN Kolic ELSE -Kolic END) <> 0),
p AS (
    SELECT c.Sifra_Art, c.Cena, c.Vazi_Od FROM CeniPlanski c JOIN SGrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
    WHERE g.Sifra_OE = @Sifra_oe AND date(c.Vazi_Od) <= date(@Datum))
SELECT z.Sifra_Art, k.ImeArt, k.EdMera AS edmera, z.Kolicina,
       COALESCE((SELECT Cena FROM p WHERE p.Sifra_Art = z.Sifra_Art ORDER BY p.Vazi_Od DESC LIMIT 1 OFFSET 1), k.MalCena) AS PrethCena,
       (SELECT Cena FROM p WHERE p.Sifra_Art = z.Sifra_Art ORDER BY p.Vazi_Od DESC LIMIT 1) AS NovaCena
FROM z JOIN KatArt k ON k.Sifra_Art = z.Sifra_Art
WHERE EXISTS (SELECT 1 FROM p WHERE p.Sifra_Art = z.Sifra_Art)
ORDER BY z.Sifra_Art;
