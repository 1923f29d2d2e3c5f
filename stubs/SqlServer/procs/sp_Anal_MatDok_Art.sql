-- Stand-in for SQL Server: procedure sp_Anal_MatDok_Art, the analytics of material documents by
-- article (a-analmatdok with articles, a-listarabat: IzvMater.AAnalMatDok): the items of the documents
-- sp_Anal_MatDok lists (the same filters, and the article range, group and subgroup), summed per
-- article: quantity, discount (Rabat; Uces the average discount %), value without tax, tax and value
-- with tax.
SELECT Sifra_Art, ImeArt, EdMera, Sifra_Gr, Sifra_Podg, Ime_Podg, SUM(Kolic) AS Kolic,
       ROUND(SUM(Iznos) / NULLIF(SUM(Kolic), 0), 4) AS Cena,
       ROUND(100.0 * SUM(Rabat) / NULLIF(SUM(Iznos) + SUM(Rabat), 0), 2) AS Uces,
       SUM(Rabat) AS Rabat, SUM(Iznos) AS Iznos, SUM(Danok) AS Danok, SUM(Iznos) + SUM(Danok) AS IznosSoDanok
FROM AnalStavr
WHERE Sifra_Art IS NOT NULL
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || Sifra_Dok || ',%')
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = @Sifra_Nal)
  AND (@Broj_Nal_Od IS NULL OR Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Za IS NULL OR Sifra_Za = @Sifra_Za) AND (@Sifra_Prim IS NULL OR Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat) AND (@Spremil IS NULL OR Spremil = @Spremil)
  AND (@Sifra_Div IS NULL OR Sifra_Div = @Sifra_Div) AND (@Sifra_Prev IS NULL OR Sifra_Prev = @Sifra_Prev)
  AND (@DogBr IS NULL OR DogBr = @DogBr)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D' AND Pec_Fisc <> 0) OR (@PecFisc = 'N' AND Pec_Fisc = 0))
  AND (@Sifra_Art_Od IS NULL OR Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR Sifra_Podg = @Sifra_Podg)
GROUP BY Sifra_Art
ORDER BY Sifra_Art;
