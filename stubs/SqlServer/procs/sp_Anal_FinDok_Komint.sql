-- Stand-in for SQL Server: procedure sp_Anal_FinDok_Komint (IzvFin.AnalFinDok, a-analfindok "Po
-- komint" with Ekran): the stored financial documents under sp_Anal_FinDok's filters (journal and
-- document type, unit or unit list @KoiOE, journal and document number, document and posting date,
-- account, client code and name range, side, sales person (@KomercKako T: the client's), division or
-- none (@NemaDivizija), the client's type, level, kind and divisions with their @KF... exclusions;
-- @SamoBezExtBr D: only those without an external number), summed per client: count, debit, credit,
-- VAT, paid, open and balance; with @SoStavki D (the "Stavki" box) one row per document instead, by
-- client, with the same sums of its own. @DaliDev (output) D when any of them is in foreign currency.
WITH d AS (
    SELECT f.* FROM FinDok f LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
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
