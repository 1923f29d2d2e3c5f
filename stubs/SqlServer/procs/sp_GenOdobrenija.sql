-- Stand-in for SQL Server: procedure sp_GenOdobrenija, the invoices a financial approval is due
-- for (ObrOdobrenija, a-vnes_finodb): the buyers' invoices on @Kto dated from @PocDatFak, not yet
-- approved, whose last payment falls in @Dat_Upl_Od..@Dat_Upl_Do, no later than the due date plus
-- @TolerDenaDocni days, leaving open no more than @TolerRazlUpl; one row per invoice with that
-- payment, the invoice's gross amount at its VAT rate (Osn1, POsn1), what is paid (Izn_Plat) and
-- the buyer's percentage (Spec_Rabat), sorted by buyer.
-- @DenoviOdob1, @DenoviOdobMal, @DodRabat, @Odobr2Rabati, @Sifra_Reg, @DenaMaxRabPlakOdOrg and
-- @RabatOdKomint go only to the other approval procedures (sp_GenOdobrenija_Dva_RabatiSP, _Dva_Rabati,
-- _RabatOdKomint); @ProcOdob only fills ProcOdobr, which this path never reads (the screen applies its own
-- percentage); @GrpOdobKup is the screen's grouping per buyer, done by the program; @KoiCeniKup (Konfig
-- Spec_Forma_Pec_Koic's letters) and @DaliIAneks1 (a firm's annex, KojaFirma CALNOREL) name marks the
-- stand-in's invoices do not keep. Konfig Odobr_PoUplati's @PoUplati 'N' approves by invoice: every
-- such invoice, paid or not (the screen hides the payment fields, so their values are not read);
-- 'F' takes @Dat_Upl_Od..@Dat_Upl_Do as the invoice's date, only invoices of the units listed in
-- @Koi_Oe_Fri (comma-separated), none settled by a document of a type in @KoiDokStornoNeOdobr.
SELECT f.Sifra_Kup, p.AnID AS AnID_Upl, f.AnID AS AnID_Fak, f.Sifra_OE AS Sifra_OEF, f.Sifra_Dok AS Sifra_DokF,
       f.Broj_Dok AS Broj_DokF, p.Datum_Dok AS Datum_Upl, f.Datum_Dok AS Datum_Fak, f.Rok, f.Dolzi AS Iznos_Fak,
       CASE WHEN f.Danok1 <> 0 AND f.Dolzi <> f.Danok1 THEN ROUND(f.Danok1 * 100.0 / (f.Dolzi - f.Danok1), 2) ELSE 0 END AS POsn1,
       0 AS POsn2, f.Dolzi AS Osn1, 0 AS Osn2, IFNULL(k.Uces, 0) AS Spec_Rabat, IFNULL(k.Uces, 0) AS ProcOdobr,
       f.Plateno_Dolzi AS Izn_Plat
FROM FinDok f
LEFT JOIN ANFINDOK p ON p.AnID = (SELECT z.AnId1 FROM Zatv z JOIN ANFINDOK u ON u.AnID = z.AnId1 WHERE z.AnId2 = f.AnID
                             ORDER BY u.Datum_Dok DESC LIMIT 1)
LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
WHERE f.Sifra_Za = '1' AND f.Dolzi > 0 AND f.Kto = @Kto AND f.Datum_Dok >= date(@PocDatFak)
  AND (@Sifra_Kup IS NULL OR f.Sifra_Kup = @Sifra_Kup)
  AND (@PoUplati IS 'N' OR (p.AnID IS NOT NULL AND (@Sifra_Nal_Upl IS NULL OR p.Sifra_Nal = @Sifra_Nal_Upl)
       AND CASE WHEN @PoUplati IS 'F' THEN f.Datum_Dok ELSE p.Datum_Dok END >= date(@Dat_Upl_Od)
       AND CASE WHEN @PoUplati IS 'F' THEN f.Datum_Dok ELSE p.Datum_Dok END < date(@Dat_Upl_Do, '+1 day')
       AND p.Datum_Dok <= date(f.Datum_Dok, '+' || (f.Rok + IFNULL(@TolerDenaDocni, 0)) || ' days')
       AND f.Otvoreno <= IFNULL(@TolerRazlUpl, 0)))
  AND (@PoUplati IS NOT 'F' OR @Koi_Oe_Fri IS NULL OR instr(',' || replace(@Koi_Oe_Fri, ' ', '') || ',', ',' || f.Sifra_OE || ',') > 0)
  AND (@PoUplati IS NOT 'F' OR NOT EXISTS (SELECT 1 FROM Zatv z JOIN ANFINDOK s ON s.AnID = z.AnId1 WHERE z.AnId2 = f.AnID
       AND instr(',' || replace(@KoiDokStornoNeOdobr, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0))
  AND NOT EXISTS (SELECT 1 FROM StaOdobr s WHERE s.AnID_Fak = f.AnID)
ORDER BY f.Sifra_Kup, f.Datum_Dok, f.AnID;
