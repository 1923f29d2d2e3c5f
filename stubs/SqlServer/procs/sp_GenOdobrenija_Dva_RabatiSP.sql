-- Stand-in for SQL Server: procedure sp_GenOdobrenija_Dva_RabatiSP (a-vnes_finodb with Konfig
-- OdobrDenaMalRabat above 0, ObrOdobrenija: a big and a small discount by the days of payment): the buyers'
-- invoices on @Kto dated from @PocDatFak (of the clients of region @Sifra_Reg when sent), not yet approved,
-- leaving open no more than @TolerRazlUpl, whose last payment falls in @Dat_Upl_Od..@Dat_Upl_Do: paid within
-- @DenoviOdob1 days of the invoice the rate (ProcOdobr) is @ProcOdob plus @DodRabat, and plus the client's
-- own discount (Uces) unless @Odobr2Rabati is 'N'; paid within @DenoviOdobMal days the client's discount
-- (Uces) alone; paid later, none (the invoice is left out).
SELECT f.Sifra_Kup, p.AnID AS AnID_Upl, f.AnID AS AnID_Fak, f.Sifra_OE AS Sifra_OEF, f.Sifra_Dok AS Sifra_DokF,
       f.Broj_Dok AS Broj_DokF, p.Datum_Dok AS Datum_Upl, f.Datum_Dok AS Datum_Fak, f.Rok, f.Dolzi AS Iznos_Fak,
       CASE WHEN f.Danok1 <> 0 AND f.Dolzi <> f.Danok1 THEN ROUND(f.Danok1 * 100.0 / (f.Dolzi - f.Danok1), 2) ELSE 0 END AS POsn1,
       0 AS POsn2, f.Dolzi AS Osn1, 0 AS Osn2, IFNULL(k.Uces, 0) AS Spec_Rabat,
       CASE WHEN p.Datum_Dok <= date(f.Datum_Dok, '+' || IFNULL(@DenoviOdob1, 0) || ' days')
            THEN IFNULL(@ProcOdob, 0) + IFNULL(@DodRabat, 0) + CASE WHEN IFNULL(@Odobr2Rabati, 'D') = 'N' THEN 0 ELSE IFNULL(k.Uces, 0) END
            ELSE IFNULL(k.Uces, 0) END AS ProcOdobr,
       f.Plateno_Dolzi AS Izn_Plat
FROM FinDok f
JOIN ANFINDOK p ON p.AnID = (SELECT z.AnId1 FROM Zatv z JOIN ANFINDOK u ON u.AnID = z.AnId1 WHERE z.AnId2 = f.AnID
                             ORDER BY u.Datum_Dok DESC LIMIT 1)
LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
WHERE f.Sifra_Za = '1' AND f.Dolzi > 0 AND f.Kto = @Kto AND f.Datum_Dok >= date(@PocDatFak)
  AND (@Sifra_Kup IS NULL OR f.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Nal_Upl IS NULL OR p.Sifra_Nal = @Sifra_Nal_Upl)
  AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND p.Datum_Dok >= date(@Dat_Upl_Od) AND p.Datum_Dok < date(@Dat_Upl_Do, '+1 day')
  AND p.Datum_Dok <= date(f.Datum_Dok, '+' || MAX(IFNULL(@DenoviOdob1, 0), IFNULL(@DenoviOdobMal, 0)) || ' days')
  AND f.Otvoreno <= IFNULL(@TolerRazlUpl, 0)
  AND NOT EXISTS (SELECT 1 FROM StaOdobr s WHERE s.AnID_Fak = f.AnID)
ORDER BY f.Sifra_Kup, f.Datum_Dok, f.AnID;
