-- Stand-in for SQL Server: procedure sp_Anal_MatDok_Art_Podgrupi, the subgroup subreport of the
-- analytics by article (a-analmatdok "Po art", IzvMater.AnalMatDok): the items (view AnalStavr)
-- that sp_Anal_MatDok_Art sums, of the articles @Sifra_Art_Od to @Sifra_Art_Do, group @Sifra_Gr and
-- subgroup @Sifra_Podg, summed per article subgroup: quantity and value, with tax when
-- @VratiCenaSoDanok is 'D'.
-- Filters as sp_Anal_MatDok's (a null one lets everything through): unit (@Sifra_OE, or the list
-- @KoiOE), type (@Sifra_Dok, or the list @TipDok), journal type, number and date ranges, client,
-- direction, receiving unit, object, sale place, agent, preparer, division, carrier, contract number
-- and fiscal receipt (@PecFisc); the date of the journal (Nalozi) the document is posted in
-- (@Datum_Nal_Od/Do) and the articles' supplier @Kto (KatArt.Kto, a-analmatdok's "Dobav").
SELECT Sifra_Gr, Sifra_Podg, Ime_Podg, SUM(Kolic) AS Kolic,
       SUM(Iznos) + CASE WHEN @VratiCenaSoDanok = 'D' THEN SUM(Danok) ELSE 0 END AS Iznos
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
  AND (@Kto IS NULL OR Sifra_Art IN (SELECT Sifra_Art FROM KatArt WHERE Kto = @Kto))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = AnalStavr.Sifra_Nal AND n.Broj_Nal = AnalStavr.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
GROUP BY Sifra_Podg
ORDER BY Sifra_Gr, Sifra_Podg;
