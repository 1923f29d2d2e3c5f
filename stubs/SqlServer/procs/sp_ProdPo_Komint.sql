-- Stand-in for SQL Server: procedure sp_ProdPo_Komint (IzvKomerc.SalesToTrade with KojIzv "TCR",
-- a-man_TopCustRep): the top customers, from the stored outgoing material documents (AnalStavr)
-- with the screen's filters (unit or units, dates, articles, buyer @Kto, group, subgroup,
-- salesman); one row a buyer with its quantity and value without and with tax, largest first.
SELECT a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos, ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR a.Sifra_Kup = @Kto) AND (@Sifra_Gr IS NULL OR a.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Pat IS NULL OR a.Sifra_Pat = @Sifra_Pat)
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
GROUP BY a.Sifra_Kup
ORDER BY SUM(a.Iznos) DESC, a.Sifra_Kup;
