-- Stand-in for SQL Server: procedure sp_PodigniOptZalPoOe @Sifra_Art (BazaOptZalOe, a-optzal_oe):
-- the article's stock levels, one row a unit with its name; no row when none is stored.
SELECT n.Sifra_Art, n.Sifra_OE, o.ImeOrg, n.Dozvoleno, n.MinZal, n.MaxZal, n.OptZal, n.MustStock
FROM OptZalPoOe n LEFT JOIN OrgEd o ON o.Sifra_OE = n.Sifra_OE
WHERE n.Sifra_Art = @Sifra_Art ORDER BY n.Sifra_OE;
