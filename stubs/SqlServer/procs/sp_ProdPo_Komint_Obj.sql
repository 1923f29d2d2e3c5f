-- Stand-in for SQL Server: procedure sp_ProdPo_Komint_Obj (IzvKomerc.CallSheet, a-man_CallSheet): the
-- call sheet of a client (and its object), from the stored outgoing material documents (AnalStavr)
-- with the screen's filters (unit or units, dates, articles, group, subgroup, salesman). Output: the
-- client's salesman (its own, else the one of its last invoice) and its address; then one row an
-- article the client bought, with quantity, value without and with tax and the last date bought.
SELECT (SELECT p.ImePat FROM Patnici p WHERE p.Sifra_Pat = COALESCE(k.Sifra_Pat,
           (SELECT a.Sifra_Pat FROM AnalStavr a WHERE a.Sifra_Kup = k.Sifra_Kup AND a.VlIzl = 'I' AND a.Sifra_Pat IS NOT NULL ORDER BY a.Datum_Dok DESC LIMIT 1))) AS Patnik,
       TRIM(IFNULL(k.Adresa, '') || ' ' || IFNULL(k.SMesto, '')) AS AdresaKup
FROM Komint k WHERE k.Sifra_Kup = rtrim(@Sifra_Kup);
SELECT a.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, SUM(a.Kolic) AS Kolic, SUM(a.Iznos) AS Iznos,
       ROUND(SUM(a.Iznos + a.Danok), 2) AS IznosSoDanok, MAX(date(a.Datum_Dok)) AS PoslDatum
FROM AnalStavr a
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I' AND a.Sifra_Za = '1' AND a.Sifra_Kup = rtrim(@Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR a.Sifra_Obj = @Sifra_Obj)
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || @Koi_OE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR a.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Pat IS NULL OR a.Sifra_Pat = @Sifra_Pat)
  AND (@TipDokProd IS NULL OR ',' || @TipDokProd || ',' LIKE '%,' || a.Sifra_Dok || ',%')
GROUP BY a.Sifra_Art
ORDER BY a.Sifra_Art;
