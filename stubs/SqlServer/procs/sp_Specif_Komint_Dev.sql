-- Stand-in for SQL Server: procedure sp_Specif_Komint_Dev (IzvFin.SpecKomint, a-specifkup and
-- a-specifdob with "Dev spec"): per client and currency the debit, credit and balance of its
-- financial documents in denars and in the currency (FinDok's Dev_Dolzi, Dev_Pobaruva, KojaVal),
-- by side (@Sifra_Za 1 buyers, 2 suppliers), document and posting date, client code and name
-- range, unit, accounts (@KoiKta, separated by commas, or @Kto), currency (@KojaVal), sales
-- person, division and the range of the balance in the currency.
SELECT * FROM (
    SELECT f.Sifra_Kup AS sifra_kup, MAX(f.ImeKup) AS imekup, f.KojaVal AS kojaval,
           SUM(f.Dolzi) AS dolzi, SUM(f.Pobaruva) AS pobaruva, SUM(f.Dolzi) - SUM(f.Pobaruva) AS saldo,
           SUM(f.Dev_Dolzi) AS dev_dolzi, SUM(f.Dev_Pobaruva) AS dev_pobaruva, SUM(f.Dev_Dolzi) - SUM(f.Dev_Pobaruva) AS dev_saldo,
           SUM(f.Dev_Dolzi - f.Dev_Plat_Dolzi) - SUM(f.Dev_Pobaruva - f.Dev_Plat_Pobar) AS dev_otvoreno,
           COUNT(*) AS brdok
    FROM FinDok f
    WHERE COALESCE(f.KojaVal, '') <> '' AND (@KojaVal IS NULL OR f.KojaVal = @KojaVal)
      AND (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok <= @Datum_Dok_Do)
      AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR f.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR f.ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@KoiKta IS NULL OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || f.Kto || ',%')
      AND (@Kto IS NULL OR f.Kto = @Kto)
      AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
      AND (@Sifra_Div IS NULL OR f.Sifra_Div = CAST(@Sifra_Div AS TEXT))
    GROUP BY f.Sifra_Kup, f.KojaVal)
WHERE (@Saldo_Od IS NULL OR dev_saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR dev_saldo <= @Saldo_Do)
  AND (COALESCE(@SaldoRazlNula, 'N') <> 'D' OR dev_saldo <> 0)
ORDER BY sifra_kup, kojaval;
