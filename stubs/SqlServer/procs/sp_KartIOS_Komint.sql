-- Stand-in for SQL Server: procedure sp_KartIOS_Komint (IzvFin.KartIOS: the client card a-kartkup,
-- the supplier card a-kartdob and the statement; MaskKomp: a compensation's open items). The
-- client's documents (view KomintDok: financial and material documents) of the buyer's side
-- (@Sifra_Za 1) or the supplier's (2), by document, posting and due date, unit, account (of the
-- financial documents), journal type, sales person (@Sifra_Pat, or the salesmen's group @KoiPat),
-- division @Sifra_Div and the units of the unit group @Koi_OE (SGrOrg), with what is paid of each;
-- by date. With the client also as supplier (IzvFin.KartKupDob: @Sifra_Za '0', both sides) the
-- documents on the second account @Kto2 are taken too, unless its "kontra" box (@KFKto2 'D') leaves
-- them out. @KoiFri (S card, N statement), @KojaStrana and @RetroIos choose the layout of the same
-- rows; @Podred goes only to sp_Kart_Kup_SoOdobr (IzvFin.KartKupSoOdobr). The
-- settling of open items (ObrZatvFin, a-finzatv) also reads the days to pay, the rate and AnID.
SELECT Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Datum_Nal AS datum_nal, Sifra_Nal AS sifra_nal, Broj_Nal AS broj_nal,
       Sifra_Kup AS sifra_kup, ImeKup AS imekup, Kto AS kto,
       CAST(julianday(Datum_Dosp) - julianday(date(Datum_Dok)) AS INTEGER) AS rok, 0 AS kurs, CASE WHEN Izvor = 'F' THEN DokID END AS anid, Opis AS opis,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Plateno_Dolzi AS plateno_dolzi, Plateno_Pobar AS plateno_pobar,
       Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS otvoreno
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR @Sifra_Za = '0' OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto OR (Kto = @Kto2 AND IFNULL(@KFKto2, 'N') <> 'D'))
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Koi_OE IS NULL OR Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@KoiPat IS NULL OR CAST(Sifra_Pat AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @KoiPat))
  AND (@Sifra_Div IS NULL OR CAST(Sifra_Div AS INT) = CAST(@Sifra_Div AS INT))
ORDER BY Datum_Dok, Izvor, DokID;
