-- Stand-in for SQL Server: procedure sp_Anal_FinDok_Komint (IzvFin.AnalFinDok, a-analfindok "Po
-- komint" with Ekran): the stored financial documents under sp_Anal_FinDok's filters (journal and
-- document type, unit, journal and document number, document and posting date, account, client
-- code and name range, side, sales person, division; @SamoBezExtBr D: only those without an
-- external number), summed per client: count, debit, credit, VAT, paid, open and balance; with
-- @SoStavki D (the "Stavki" box) one row per document instead, by client, with the same sums of
-- its own. @DaliDev (output) D when any of them is in foreign currency.
WITH d AS (
    SELECT f.* FROM FinDok f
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
      AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
      AND (@Sifra_Div IS NULL OR f.Sifra_Div = CAST(@Sifra_Div AS TEXT))
      AND (COALESCE(@SamoBezExtBr, 'N') <> 'D' OR f.BrojDok = '')
)
SELECT sifra_kup, imekup, sifra_oe, sifra_dok, imedok, broj_dok, brojdok, datum_dok, kto, brdok, dolzi, pobaruva, danok1, danok2,
       plateno, otvoreno, saldo, MAX(DaliDev) OVER () AS DaliDev
FROM (
    SELECT Sifra_Kup AS sifra_kup, MAX(ImeKup) AS imekup, NULL AS sifra_oe, NULL AS sifra_dok, '' AS imedok, NULL AS broj_dok,
           '' AS brojdok, NULL AS datum_dok, '' AS kto, COUNT(*) AS brdok, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva,
           SUM(Danok1) AS danok1, SUM(Danok2) AS danok2, SUM(Plateno_Dolzi + Plateno_Pobar) AS plateno, SUM(Otvoreno) AS otvoreno,
           SUM(Dolzi) - SUM(Pobaruva) AS saldo, MAX(CASE WHEN KojaVal <> '' THEN 'D' ELSE 'N' END) AS DaliDev
    FROM d WHERE COALESCE(@SoStavki, 'N') <> 'D' GROUP BY Sifra_Kup
    UNION ALL
    SELECT Sifra_Kup, ImeKup, Sifra_OE, Sifra_Dok, ImeDok, Broj_Dok, BrojDok, Datum_Dok, Kto, 1, Dolzi, Pobaruva, Danok1, Danok2,
           Plateno_Dolzi + Plateno_Pobar, Otvoreno, Dolzi - Pobaruva, CASE WHEN KojaVal <> '' THEN 'D' ELSE 'N' END
    FROM d WHERE COALESCE(@SoStavki, 'N') = 'D')
ORDER BY sifra_kup, datum_dok, sifra_oe, sifra_dok, broj_dok;
