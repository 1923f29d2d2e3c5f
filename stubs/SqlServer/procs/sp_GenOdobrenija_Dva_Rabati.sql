-- Stand-in for SQL Server: procedure sp_GenOdobrenija_Dva_Rabati (a-vnes_finodb with Konfig
-- SpecFormaPecSpecRabatKomint 'D', ObrOdobrenija: two discounts per client): the buyers' invoices on @Kto
-- dated from @PocDatFak, not yet approved, leaving open no more than @TolerRazlUpl, whose last payment falls
-- in @Dat_Upl_Od..@Dat_Upl_Do. Paid within the days of the highest discount (with @DenaMaxRabPlakOdOrg 'D'
-- those of the invoice's unit, OrgEd.DenaMaxRabPlak; else the invoice's term), the rate (ProcOdobr) is the
-- client's special discount Komint.Spec_Rabat plus @DodRabat, and plus its ordinary one (Uces) unless
-- @Odobr2Rabati is 'N'; paid later but within the term plus @TolerDenaDocni days, the ordinary one alone.
SELECT f.Sifra_Kup, p.AnID AS AnID_Upl, f.AnID AS AnID_Fak, f.Sifra_OE AS Sifra_OEF, f.Sifra_Dok AS Sifra_DokF,
       f.Broj_Dok AS Broj_DokF, p.Datum_Dok AS Datum_Upl, f.Datum_Dok AS Datum_Fak, f.Rok, f.Dolzi AS Iznos_Fak,
       CASE WHEN f.Danok1 <> 0 AND f.Dolzi <> f.Danok1 THEN ROUND(f.Danok1 * 100.0 / (f.Dolzi - f.Danok1), 2) ELSE 0 END AS POsn1,
       0 AS POsn2, f.Dolzi AS Osn1, 0 AS Osn2, IFNULL(k.Uces, 0) AS Spec_Rabat,
       CASE WHEN p.Datum_Dok <= date(f.Datum_Dok, '+' || IFNULL(CASE WHEN @DenaMaxRabPlakOdOrg = 'D' THEN o.DenaMaxRabPlak ELSE f.Rok END, 0) || ' days')
            THEN IFNULL(k.Spec_Rabat, 0) + IFNULL(@DodRabat, 0) + CASE WHEN IFNULL(@Odobr2Rabati, 'D') = 'N' THEN 0 ELSE IFNULL(k.Uces, 0) END
            ELSE IFNULL(k.Uces, 0) END AS ProcOdobr,
       f.Plateno_Dolzi AS Izn_Plat
FROM FinDok f
JOIN ANFINDOK p ON p.AnID = (SELECT z.AnId1 FROM Zatv z JOIN ANFINDOK u ON u.AnID = z.AnId1 WHERE z.AnId2 = f.AnID
                             ORDER BY u.Datum_Dok DESC LIMIT 1)
LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = f.Sifra_OE
WHERE f.Sifra_Za = '1' AND f.Dolzi > 0 AND f.Kto = @Kto AND f.Datum_Dok >= date(@PocDatFak)
  AND (@Sifra_Kup IS NULL OR f.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Nal_Upl IS NULL OR p.Sifra_Nal = @Sifra_Nal_Upl)
  AND p.Datum_Dok >= date(@Dat_Upl_Od) AND p.Datum_Dok < date(@Dat_Upl_Do, '+1 day')
  AND p.Datum_Dok <= date(f.Datum_Dok, '+' || (f.Rok + IFNULL(@TolerDenaDocni, 0)) || ' days')
  AND f.Otvoreno <= IFNULL(@TolerRazlUpl, 0)
  AND NOT EXISTS (SELECT 1 FROM StaOdobr s WHERE s.AnID_Fak = f.AnID)
ORDER BY f.Sifra_Kup, f.Datum_Dok, f.AnID;
