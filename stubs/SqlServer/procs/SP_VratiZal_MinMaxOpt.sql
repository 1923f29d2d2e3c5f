-- Stand-in for SQL Server: procedure SP_VratiZal_MinMaxOpt @Sifra_Art (PrikZalSiteOe, the stock of all
-- units that F7 on an item opens, with Konfig f7_opt_zal D): the article's minimum, maximum and
-- optimal stock per unit (OptZalPoOe), by unit; the window shows the first four.
SELECT Sifra_OE AS Sifra_Oe, MinZal, MaxZal, OptZal
FROM OptZalPoOe
WHERE Sifra_Art = @Sifra_Art
ORDER BY Sifra_OE;
