-- Stand-in for SQL Server: procedure sp_Anal_FinDok (IzvFin.AnalFinDok, a-analfindok): the stored
-- financial documents by journal and document type, unit, journal and document number, document
-- and posting date, account, client code and name range, buyer or supplier side and sales person
-- (@SamoBezExtBr D: only those without an external number), with the client's and the type's
-- names, what is paid and what is open; @DaliDev D when they are in foreign currency.
SELECT f.Sifra_OE AS sifra_oe, f.ImeOrg AS imeorg, f.Sifra_Dok AS sifra_dok, f.ImeDok AS imedok, f.Broj_Dok AS broj_dok,
       f.BrojDok AS brojdok, f.Datum_Dok AS datum_dok, f.Datum_Dosp AS datum_dosp, f.Sifra_Nal AS sifra_nal, f.Broj_Nal AS broj_nal,
       f.Datum_Nal AS datum_nal, f.Sifra_Kup AS sifra_kup, f.ImeKup AS imekup, f.Kto AS kto, f.Opis AS opis,
       f.Dolzi AS dolzi, f.Pobaruva AS pobaruva, f.Danok1 AS danok1, f.Danok2 AS danok2,
       f.Plateno_Dolzi + f.Plateno_Pobar AS plateno, f.Otvoreno AS otvoreno,
       CASE WHEN f.KojaVal <> '' THEN 'D' ELSE 'N' END AS DaliDev
FROM FinDok f
WHERE (@Sifra_Nal IS NULL OR f.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Sifra_Dok IS NULL OR f.Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Broj_Nal_Od IS NULL OR f.Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR f.Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR f.Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR f.Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
  AND (@Kto IS NULL OR f.Kto = @Kto)
  AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Ime_Kup_Od IS NULL OR f.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR f.ImeKup <= @Ime_Kup_Do)
  AND (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = @Sifra_Pat)
  AND (COALESCE(@SamoBezExtBr, 'N') <> 'D' OR f.BrojDok = '')
ORDER BY f.Datum_Dok, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok;
