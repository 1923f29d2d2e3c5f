-- Stand-in for SQL Server: procedure sp_Anal_FinDok (IzvFin.AnalFinDok, a-analfindok): the stored
-- financial documents by journal and document type, unit (@Sifra_OE or the list @KoiOE), journal and
-- document number, document and posting date, account, client code and name range, buyer or supplier
-- side, sales person (the document's, with @KomercKako T the client's present one) and division
-- (@Sifra_Div; @NemaDivizija D: only those without one), the client's type @Tipkup, level
-- @Sifra_Nivo, kind @Sifra_Tip and divisions @Pod1..5 (the code range, type, level and divisions
-- each left out instead with its @KF... D) (@SamoBezExtBr D: only those without an external number),
-- with the client's and the type's names, what is paid and what is open; @DaliDev D when they are in
-- foreign currency. @NeVoKasStav: sent only by ObrStaviUplVoNal and ObrIzvadiUplOdKasa, which no menu code
-- opens.
SELECT f.Sifra_OE AS sifra_oe, f.ImeOrg AS imeorg, f.Sifra_Dok AS sifra_dok, f.ImeDok AS imedok, f.Broj_Dok AS broj_dok,
       f.BrojDok AS brojdok, f.Datum_Dok AS datum_dok, f.Datum_Dosp AS datum_dosp, f.Sifra_Nal AS sifra_nal, f.Broj_Nal AS broj_nal,
       f.Datum_Nal AS datum_nal, f.Sifra_Kup AS sifra_kup, f.ImeKup AS imekup, f.Kto AS kto, f.Opis AS opis,
       f.Dolzi AS dolzi, f.Pobaruva AS pobaruva, f.Danok1 AS danok1, f.Danok2 AS danok2,
       f.Plateno_Dolzi + f.Plateno_Pobar AS plateno, f.Otvoreno AS otvoreno,
       CASE WHEN f.KojaVal <> '' THEN 'D' ELSE 'N' END AS DaliDev
FROM FinDok f LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
WHERE (@Sifra_Nal IS NULL OR f.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Sifra_Dok IS NULL OR f.Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Broj_Nal_Od IS NULL OR f.Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR f.Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR f.Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR f.Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
  AND (@Kto IS NULL OR f.Kto = @Kto)
  AND ((@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
       OR (@Sifra_Kup_Od IS NULL AND @Sifra_Kup_Do IS NULL)) = (COALESCE(@KFSifra_Kup, '') <> 'D' OR (@Sifra_Kup_Od IS NULL AND @Sifra_Kup_Do IS NULL))
  AND (@Ime_Kup_Od IS NULL OR f.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR f.ImeKup <= @Ime_Kup_Do)
  AND (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE f.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Sifra_Div IS NULL OR f.Sifra_Div = CAST(@Sifra_Div AS TEXT))
  AND (COALESCE(@SamoBezExtBr, 'N') <> 'D' OR f.BrojDok = '')
  AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || f.Sifra_OE || ',') > 0)
  AND (@Tipkup IS NULL OR COALESCE(m.TipKup = @Tipkup, 0) = (COALESCE(@KFTipkup, '') <> 'D'))
  AND (@Sifra_Nivo IS NULL OR COALESCE(m.Sifra_Nivo = @Sifra_Nivo, 0) = (COALESCE(@KFSifra_Nivo, '') <> 'D'))
  AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = @Pod1, 0) = (COALESCE(@KFPod1, '') <> 'D'))
  AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = @Pod2, 0) = (COALESCE(@KFPod2, '') <> 'D'))
  AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = @Pod3, 0) = (COALESCE(@KFPod3, '') <> 'D'))
  AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = @Pod4, 0) = (COALESCE(@KFPod4, '') <> 'D'))
  AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = @Pod5, 0) = (COALESCE(@KFPod5, '') <> 'D'))
  AND (COALESCE(@NemaDivizija, 'N') <> 'D' OR COALESCE(f.Sifra_Div, '') = '')
ORDER BY f.Datum_Dok, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok;
