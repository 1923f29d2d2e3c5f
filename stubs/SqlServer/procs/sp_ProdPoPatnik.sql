-- Stand-in for SQL Server: procedure sp_ProdPoPatnik (IzvKomerc.SalesToTrade, a-man_SalesToTrade):
-- the sales to trade of a salesman, from the stored outgoing material documents (AnalStavr) with
-- the screen's filters (unit or units, dates, articles, buyer @Kto, group, subgroup, salesman); one
-- row a buyer and article with quantity, value without tax (Iznos) and with it (IznosSoDanok).
SELECT a.Sifra_Pat, (SELECT p.ImePat FROM Patnici p WHERE p.Sifra_Pat = a.Sifra_Pat) AS ImePat, a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup,
       a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos,
       ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.Sifra_Kup = @Kto) AND (@Sifra_Gr IS NULL OR a.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Pat IS NULL OR a.Sifra_Pat = @Sifra_Pat)
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
GROUP BY a.Sifra_Pat, a.Sifra_Kup, a.Sifra_Art
ORDER BY a.Sifra_Pat, a.Sifra_Kup, a.Sifra_Art;
