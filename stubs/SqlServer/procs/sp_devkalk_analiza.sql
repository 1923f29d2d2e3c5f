-- Stand-in for SQL Server: procedure sp_devkalk_analiza, no parameters (MaskDevKalk.AnalizaCeni.vb CistaAnalizaCeni:
-- a-devkalk's button m-analiza, shown with Konfig auto_devkalk_sysceni D): the columns of the price
-- analysis, typed as a calculation's items (DevStavk) and articles (KatArt) keep them, and no rows (the
-- screen adds one row per item of the calculation on the screen itself, in its order): article, name,
-- unit, discount, row, quantity, customs rate, tax rate, currency, sale and purchase price, and
-- OdnadvorMarza, the default margin the screen puts on items without a sale price.
SELECT s.Sifra_Art AS Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, s.Uces AS RabatProc, s.RBr AS Rbr,
    s.Kolic AS Kolic, s.CarProc AS CarProc, s.POsn AS ProcOsn, s.DevCena AS DevCena, s.ProdCena AS ProdCena,
    s.NabCena AS NabCena, s.KaloProc AS OdnadvorMarza
FROM DevStavk s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE 0;
