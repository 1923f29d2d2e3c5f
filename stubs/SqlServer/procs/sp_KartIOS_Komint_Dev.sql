-- Stand-in for SQL Server: procedure sp_KartIOS_Komint_Dev (IzvFin.DevKart: a-kartkup and a-kartdob
-- with "Dev kartica", @KoiFri S, or "Dev IOS", N): the client's financial documents in foreign
-- currency (FinDok with KojaVal) of the buyer's side (@Sifra_Za 1) or the supplier's (2), by
-- document and posting date, unit, account, currency and division, each in denars and in its
-- currency with what is paid of it; the statement (N) only those still open in the currency.
-- The settling of open items (ObrZatvFin, a-finzatv, on a currency account) also sends the sales
-- person @Sifra_Pat and the order @Podred ('D' by due date, otherwise by document date), and reads
-- each item's days to pay and AnID; it sends @Koi_OE only to the domestic sp_KartIOS_Komint.
SELECT Sifra_OE AS sifra_oe, Sifra_Za AS sifra_za, Sifra_Dok AS sifra_dok, ImeDok AS imedok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Datum_Nal AS datum_nal, Sifra_Nal AS sifra_nal, Broj_Nal AS broj_nal,
       Sifra_Kup AS sifra_kup, ImeKup AS imekup, Kto AS kto, Sifra_Div AS sifra_div, Opis AS opis, Rok AS rok, AnID AS anid, KojaVal AS kojaval, Kurs AS kurs,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Dev_Dolzi AS dev_dolzi, Dev_Pobaruva AS dev_pobaruva,
       Dev_Plat_Dolzi AS dev_plat_dolzi, Dev_Plat_Pobar AS dev_plat_pobar,
       Dev_Dolzi - Dev_Plat_Dolzi - (Dev_Pobaruva - Dev_Plat_Pobar) AS dev_otvoreno
FROM FinDok
WHERE Sifra_Kup = @Sifra_Kup AND COALESCE(KojaVal, '') <> '' AND (@KojaVal IS NULL OR KojaVal = @KojaVal)
  AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Kto = @Kto)
  AND (@Sifra_Div IS NULL OR Sifra_Div = CAST(@Sifra_Div AS TEXT))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (COALESCE(@KoiFri, 'S') <> 'N' OR Dev_Dolzi - Dev_Plat_Dolzi - (Dev_Pobaruva - Dev_Plat_Pobar) <> 0)
ORDER BY CASE WHEN @Podred = 'D' THEN Datum_Dosp END, Datum_Dok, AnID;
