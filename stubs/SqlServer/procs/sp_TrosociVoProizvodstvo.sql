-- Stand-in for SQL Server: procedure sp_TrosociVoProizvodstvo, the consumption of materials in
-- production (a-potr_repro, IzvMater.PregPotrReproMat): the items of the stored documents (view
-- AnalStavr) of unit @Sifra_OE in direction @VlIzl (the screen's default V), of type @Sifra_Dok and
-- the number and date ranges when given, summed per article: quantity, the value at the items'
-- purchase prices (NabVrednost) and the documents' value without tax (Iznos).
SELECT Sifra_Art, MIN(ImeArt) AS ImeArt, MIN(EdMera) AS EdMera, MIN(Sifra_Podg) AS Sifra_Podg, MIN(Ime_Podg) AS Ime_Podg,
       SUM(Kolic) AS Kolic, ROUND(SUM(Kolic * NabCena), 2) AS NabVrednost, SUM(Iznos) AS Iznos
FROM AnalStavr
WHERE Sifra_Art IS NOT NULL
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok)
  AND (@Broj_Dok_Od IS NULL OR Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
GROUP BY Sifra_Art
ORDER BY Sifra_Art;
