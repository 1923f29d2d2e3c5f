-- Stand-in for SQL Server: procedure sp_PreglPocNabCeni, the review of a unit's opening purchase
-- prices (IzvFin.PregPocNabC, a-pregpoc_nabC): article, name, unit, price and date.
SELECT p.Sifra_Oe, p.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(k.EdMera, '') AS EdMera, p.NabCena, p.Datum_Dok
FROM PocNabCeni p LEFT JOIN KatArt k ON k.Sifra_Art = p.Sifra_Art
WHERE p.Sifra_Oe = @Sifra_OE ORDER BY p.Sifra_Art;
