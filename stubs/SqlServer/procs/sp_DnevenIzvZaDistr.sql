-- Stand-in for SQL Server: procedure sp_DnevenIzvZaDistr (IzvMater.DnIzvDistrPP, a-dnizvdistr_PP): the
-- daily report per distributor: a unit's outgoing items to buyers in a period (AnalStavr) by carrier
-- and article with the article range and carrier; quantity and value with tax; @Podred 'A' orders
-- by the article's name.
SELECT a.Sifra_Prev, MIN(p.ImePrev) AS ImePrev, a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera,
       SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a LEFT JOIN Prevoznik p ON p.Sifra_Prev = a.Sifra_Prev
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1' AND a.Sifra_OE = @Sifra_OE
  AND (@Datum_DokOd IS NULL OR a.Datum_Dok >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR a.Datum_Dok < date(@Datum_DokDo, '+1 day'))
  AND (@Sifra_ArtOd IS NULL OR a.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR a.Sifra_Art <= @Sifra_ArtDo)
  AND (@Sifra_Prev IS NULL OR a.Sifra_Prev = @Sifra_Prev)
GROUP BY a.Sifra_Prev, a.Sifra_Art
ORDER BY a.Sifra_Prev, CASE WHEN @Podred = 'A' THEN MIN(a.ImeArt) ELSE a.Sifra_Art END;
