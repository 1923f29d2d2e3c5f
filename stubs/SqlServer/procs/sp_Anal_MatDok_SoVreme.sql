-- Stand-in for SQL Server: procedure sp_Anal_MatDok_SoVreme, the analytics of material documents with
-- the time they were entered (a-AMD_vreme, IzvMater.AMDVreme): one row per stored document (view AnalStavr)
-- with its id (DokrID, which a-vlezporand marks), client, entry time (Datum_Vnes) and value without tax (Iznos), discount, tax and value with
-- tax; @BezOdbRabat 'D?' gives the value before the discount. Filters (a null one
-- lets everything through): unit (@Sifra_OE, or the list @KoiOE), type (@Sifra_Dok, or the list @TipDok),
-- journal type, number and date ranges, client, direction (@VlIzl), receiving unit, object, sale place,
-- agent, preparer, division, carrier, contract number and fiscal receipt (@PecFisc 'D' printed, 'N' not),
-- the document's level (@Sifra_Nivo) and operator (@Sifra_Oper: Dokr's Sifra_Kor); @PoKojDatum 'V'
-- ("Datum vnes") puts the date range on the entry date. @Datum_Nal_Od/Do: the date of the journal (Nalozi) the document is posted in.
SELECT DokrID, Sifra_OE, ImeOrg, Sifra_Dok, ImeDok, Broj_Dok, Datum_Dok, VlIzl, Sifra_Nal, Broj_Nal, Sifra_Kup, ImeKup, SMesto,
       Spremil, Datum_Vnes, SUM(Kolic) AS Kolic,
       SUM(Iznos) + CASE WHEN @BezOdbRabat LIKE 'D%' THEN SUM(Rabat) ELSE 0 END AS Iznos,
       SUM(Rabat) AS Rabat, SUM(Danok) AS Danok, SUM(Iznos) + SUM(Danok) AS IznosSoDanok
FROM AnalStavr
WHERE (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || Sifra_Dok || ',%')
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = @Sifra_Nal)
  AND (@Broj_Nal_Od IS NULL OR Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Za IS NULL OR Sifra_Za = @Sifra_Za) AND (@Sifra_Prim IS NULL OR Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat) AND (@Spremil IS NULL OR Spremil = @Spremil)
  AND (@Sifra_Div IS NULL OR Sifra_Div = @Sifra_Div) AND (@Sifra_Prev IS NULL OR Sifra_Prev = @Sifra_Prev)
  AND (@DogBr IS NULL OR DogBr = @DogBr)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D' AND Pec_Fisc <> 0) OR (@PecFisc = 'N' AND Pec_Fisc = 0))
  AND (@Sifra_Nivo IS NULL OR DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Nivo = @Sifra_Nivo))
  AND (@Sifra_Oper IS NULL OR DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Kor = @Sifra_Oper))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = AnalStavr.Sifra_Nal AND n.Broj_Nal = AnalStavr.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
GROUP BY DokrID
ORDER BY Datum_Vnes, DokrID;
