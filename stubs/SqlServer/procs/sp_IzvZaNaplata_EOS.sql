-- Stand-in for SQL Server: procedure sp_IzvZaNaplata_EOS (IzvFin.KngFktNaplata, a-napl "Po uplati" with
-- the EOS box, shown with Konfig IzvAgencija E; always on the screen): the collection report for the
-- agency in sp_IzvZaNaplata's columns and rows: the invoices (documents of type 1, TipDok) of the
-- side @Sifra_Za with the payments that closed them (Zatv), one row per payment (with @Fra_Uplata 1,
-- the book of invoices, an unpaid invoice on one row without one). The caller sends it neither
-- @VratiPod nor @KomercOd; the stand-in's tables keep no mark of the invoices handed to the agency,
-- so every invoice of the filters is listed. Filters as sp_IzvZaNaplata's: document dates the
-- payment's (for the book the invoice's); posting and due dates, journal and document type, unit,
-- account, sales rep, client range and division the invoice's; @KoiUpl P only invoices paid up to
-- @TolerKusok denars, N the unpaid, D those paid in part, S all.
-- @KoiFri goes only to sp_IzvZaNaplata (by invoices, outside EOS): IzvFin.KngFktNaplata never sends it here.
SELECT f.Sifra_Kup AS sifra_kup, f.ImeKup AS imekup, COALESCE(f.Sifra_Pat, '') AS sifra_pat, f.Sifra_OE AS sifra_oe, f.ImeOrg AS imeorg,
       COALESCE(f.Sifra_Div, '') AS sifra_div, f.Sifra_Dok AS sifra_dok, f.ImeDok AS imedok, f.Broj_Dok AS broj_dok, f.BrojDok AS brojdok,
       f.Datum_Dok AS datum_dok, f.Datum_Dosp AS datum_dosp, f.Dolzi + f.Pobaruva AS iznos, f.Danok1 + f.Danok2 AS danok,
       u.Sifra_Dok AS usifra_dok, u.ImeDok AS uimedok, u.Broj_Dok AS ubroj_dok, u.Datum_Dok AS datum_upl,
       COALESCE(z.Iznos, 0) AS naplateno, f.Otvoreno AS otvoreno,
       CAST(julianday(date(u.Datum_Dok)) - julianday(date(f.Datum_Dok)) AS INTEGER) AS denovi,
       CAST(julianday(date(u.Datum_Dok)) - julianday(f.Datum_Dosp) AS INTEGER) AS denovi_docna
FROM FinDok f
JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok AND t.TipDok = '1'
LEFT JOIN Zatv z ON z.AnId2 = f.AnID
LEFT JOIN FinDok u ON u.AnID = z.AnId1
WHERE (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (z.AnId1 IS NOT NULL OR @Fra_Uplata = '1')
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @Fra_Uplata = '1' THEN f.Datum_Dok ELSE u.Datum_Dok END >= @Datum_Dok_Od)
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @Fra_Uplata = '1' THEN f.Datum_Dok ELSE u.Datum_Dok END <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR f.Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR f.Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_Nal IS NULL OR f.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Sifra_Dok IS NULL OR f.Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR f.Kto = @Kto)
  AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
  AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Div IS NULL OR f.Sifra_Div = CAST(@Sifra_Div AS TEXT))
  AND CASE COALESCE(@KoiUpl, 'S') WHEN 'P' THEN f.Otvoreno <= COALESCE(@TolerKusok, 0)
                                  WHEN 'N' THEN f.Plateno_Dolzi + f.Plateno_Pobar = 0
                                  WHEN 'D' THEN f.Plateno_Dolzi + f.Plateno_Pobar <> 0 AND f.Otvoreno > COALESCE(@TolerKusok, 0)
                                  ELSE 1 END
ORDER BY f.Sifra_Kup, f.Datum_Dok, f.Sifra_Dok, f.Broj_Dok, u.Datum_Dok;
