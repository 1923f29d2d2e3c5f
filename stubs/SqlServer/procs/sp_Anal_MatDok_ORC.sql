-- Stand-in for SQL Server: procedure sp_Anal_MatDok_ORC, the realised price difference by document
-- (a-ORC_podok "Po dok" and "Zbirno", IzvMater.ORCpoDok): the items of the outgoing stored documents
-- (view AnalStavr; the filters of sp_Anal_MatDok that the screen sends: journal type and number
-- range, document type, unit or list @KoiOE, number and date ranges, client) summed per document:
-- quantity, value without tax (Iznos), purchase value (Nabavna, at the item's purchase price), their
-- difference (Razlika) and its percentage of the purchase value.
SELECT Sifra_OE, Sifra_Dok, ImeDok, Broj_Dok, Datum_Dok, Sifra_Kup, ImeKup, SUM(Kolic) AS Kolic, SUM(Iznos) AS Iznos,
       ROUND(SUM(Kolic * NabCena), 2) AS Nabavna, ROUND(SUM(Iznos) - SUM(Kolic * NabCena), 2) AS Razlika,
       ROUND(100.0 * (SUM(Iznos) - SUM(Kolic * NabCena)) / NULLIF(SUM(Kolic * NabCena), 0), 2) AS ProcRazlika
FROM AnalStavr
WHERE Sifra_Art IS NOT NULL AND VlIzl = 'I'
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
GROUP BY DokrID
ORDER BY Datum_Dok, Sifra_OE, Sifra_Dok, Broj_Dok;
