-- Stand-in for SQL Server: procedure sp_Anal_MatDok_Art, the analytics of material documents by
-- article (a-analmatdok with articles, a-listarabat: IzvMater.AAnalMatDok): the items of the documents
-- sp_Anal_MatDok lists (the same filters, and the article range, group and subgroup), summed per
-- article: quantity, discount (Rabat; Uces the average discount %), value without tax, tax and value
-- with tax. Also the article's kind (@MatUsl M materials, U services), location and classes
-- @Drugo1..5 (KatArt), the client's region (@Sifra_Reg), and @NemaKomint, @NemaPatnik, @NemaDivizija
-- 'D' only the documents without client, salesman or division; the document's level (@Sifra_Nivo,
-- all other levels with @KFSifra_Nivo 'D'), its operator (@Sifra_Oper: Dokr's Sifra_Kor), and
-- @PoKojDatum 'V' ("Datum vnes") the date range on the entry date.
-- @Datum_Nal_Od/Do: the date of the journal (Nalozi) the document is posted in.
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
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Za IS NULL OR Sifra_Za = @Sifra_Za) AND (@Sifra_Prim IS NULL OR Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat) AND (@Spremil IS NULL OR Spremil = @Spremil)
  AND (@Sifra_Div IS NULL OR Sifra_Div = @Sifra_Div) AND (@Sifra_Prev IS NULL OR Sifra_Prev = @Sifra_Prev)
  AND (@DogBr IS NULL OR DogBr = @DogBr)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D' AND Pec_Fisc <> 0) OR (@PecFisc = 'N' AND Pec_Fisc = 0))
  AND (@Sifra_Art_Od IS NULL OR Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR Sifra_Podg = @Sifra_Podg)
  AND (@MatUsl IS NULL AND @Lokacija IS NULL AND @Drugo1 IS NULL AND @Drugo2 IS NULL AND @Drugo3 IS NULL AND @Drugo4 IS NULL
       AND @Drugo5 IS NULL OR Sifra_Art IN (SELECT Sifra_Art FROM KatArt WHERE (@MatUsl IS NULL OR smatusl = @MatUsl)
       AND (@Lokacija IS NULL OR lokacija = @Lokacija) AND (@Drugo1 IS NULL OR Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR Drugo2 = @Drugo2)
       AND (@Drugo3 IS NULL OR Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR Drugo5 = @Drugo5)))
  AND (@Sifra_Reg IS NULL OR Sifra_Kup IN (SELECT Sifra_Kup FROM Komint WHERE Sifra_reg = @Sifra_Reg))
  AND (IFNULL(@NemaKomint, 'N') <> 'D' OR IFNULL(Sifra_Kup, '') = '') AND (IFNULL(@NemaPatnik, 'N') <> 'D' OR IFNULL(Sifra_Pat, '') = '')
  AND (IFNULL(@NemaDivizija, 'N') <> 'D' OR IFNULL(Sifra_Div, '') = '')
  AND (@Sifra_Nivo IS NULL OR (DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Nivo = @Sifra_Nivo)) <> (IFNULL(@KFSifra_Nivo, 'N') = 'D'))
  AND (@Sifra_Oper IS NULL OR DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Kor = @Sifra_Oper))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = AnalStavr.Sifra_Nal AND n.Broj_Nal = AnalStavr.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
GROUP BY Sifra_Art
ORDER BY Sifra_Art;
