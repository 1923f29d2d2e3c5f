-- Stand-in for SQL Server: procedure sp_KartZatv_Komint (IzvFin.KartIOS and IzvFin.DevKart: the
-- client card a-kartkup / a-kartdob "Kako zatvoreni", in denars or with @Dev D in the documents'
-- currency): the client's financial documents of the side asked (@Sifra_Za 1 buyer, 2 supplier), by
-- document, posting and due date, unit, account, sales person and currency, each with the documents
-- that closed it or that it closed (Zatv), one row per settlement, and how many days after its due
-- date it was closed; @KojaStrana D only the invoices, P only the payments (TipDok 1 and 2), S or
-- none both. A document nothing closed stands on one row without a settlement.
SELECT f.Sifra_OE AS sifra_oe, f.Sifra_Za AS sifra_za, f.Sifra_Dok AS sifra_dok, f.ImeDok AS imedok, f.Broj_Dok AS broj_dok,
       f.BrojDok AS brojdok, f.Datum_Dok AS datum_dok, f.Datum_Dosp AS datum_dosp, f.Datum_Nal AS datum_nal, f.Sifra_Kup AS sifra_kup,
       f.ImeKup AS imekup, f.Kto AS kto, f.Opis AS opis, f.KojaVal AS kojaval,
       CASE WHEN @Dev = 'D' THEN f.Dev_Dolzi ELSE f.Dolzi END AS dolzi,
       CASE WHEN @Dev = 'D' THEN f.Dev_Pobaruva ELSE f.Pobaruva END AS pobaruva,
       z.Sifra_Dok AS zsifra_dok, z.ImeDok AS zimedok, z.Broj_Dok AS zbroj_dok, z.BrojDok AS zbrojdok, z.Datum_Dok AS zdatum_dok,
       CASE WHEN @Dev = 'D' THEN s.Iznos_Dev ELSE s.Iznos END AS zatvoreno,
       CAST(julianday(date(z.Datum_Dok)) - julianday(f.Datum_Dosp) AS INTEGER) AS denovi,
       CASE WHEN @Dev = 'D' THEN f.Dev_Dolzi + f.Dev_Pobaruva - f.Dev_Plat_Dolzi - f.Dev_Plat_Pobar ELSE f.Otvoreno END AS otvoreno
FROM FinDok f
LEFT JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok
LEFT JOIN Zatv s ON s.AnId1 = f.AnID OR s.AnId2 = f.AnID
LEFT JOIN FinDok z ON z.AnID = CASE WHEN s.AnId1 = f.AnID THEN s.AnId2 ELSE s.AnId1 END
WHERE f.Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (COALESCE(@KojaStrana, 'S') = 'S' OR (@KojaStrana = 'D' AND t.TipDok = '1') OR (@KojaStrana = 'P' AND t.TipDok = '2'))
  AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR f.Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR f.Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR f.Kto = @Kto)
  AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
  AND (@Dev IS NULL OR COALESCE(f.KojaVal, '') <> '') AND (@KojaVal IS NULL OR f.KojaVal = @KojaVal)
ORDER BY f.Datum_Dok, f.AnID, z.Datum_Dok;
