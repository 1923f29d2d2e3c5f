-- Stand-in for SQL Server: procedure sp_Kart_ZatvStavki (IzvFin.KartZatvStavki: a-kartkup /
-- a-kartdob "Zatvoreni stavki"): the client's financial documents of the side asked (@Sifra_Za 1
-- buyer, 2 supplier, 0 both) that settlements (Zatv) closed, one row per settlement with the
-- document that closed it and how many days after the due date; @KoiFri P only those paid in
-- full, N only those paid in part, M both, R also those nothing closed (on one row without a
-- settlement); by document, posting and due date, unit and account.
SELECT f.Sifra_OE AS sifra_oe, f.Sifra_Za AS sifra_za, f.Sifra_Dok AS sifra_dok, f.ImeDok AS imedok, f.Broj_Dok AS broj_dok,
       f.BrojDok AS brojdok, f.Datum_Dok AS datum_dok, f.Datum_Dosp AS datum_dosp, f.Datum_Nal AS datum_nal, f.Sifra_Kup AS sifra_kup,
       f.ImeKup AS imekup, f.Kto AS kto, f.Opis AS opis, f.Dolzi AS dolzi, f.Pobaruva AS pobaruva,
       f.Plateno_Dolzi + f.Plateno_Pobar AS plateno, f.Otvoreno AS otvoreno,
       z.Sifra_Dok AS zsifra_dok, z.ImeDok AS zimedok, z.Broj_Dok AS zbroj_dok, z.BrojDok AS zbrojdok, z.Datum_Dok AS zdatum_dok,
       s.Iznos AS zatvoreno, CAST(julianday(date(z.Datum_Dok)) - julianday(f.Datum_Dosp) AS INTEGER) AS denovi
FROM FinDok f
JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok AND t.TipDok = '1'
LEFT JOIN Zatv s ON s.AnId2 = f.AnID
LEFT JOIN FinDok z ON z.AnID = s.AnId1
WHERE f.Sifra_Kup = @Sifra_Kup AND (COALESCE(@Sifra_Za, '0') = '0' OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND CASE COALESCE(@KoiFri, 'M') WHEN 'P' THEN f.Otvoreno = 0 AND s.AnId1 IS NOT NULL
                                  WHEN 'N' THEN f.Otvoreno <> 0 AND s.AnId1 IS NOT NULL
                                  WHEN 'M' THEN s.AnId1 IS NOT NULL ELSE 1 END
  AND (@Datum_Dok_Od IS NULL OR f.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR f.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR f.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR f.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR f.Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR f.Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR f.Kto = @Kto)
ORDER BY f.Datum_Dok, f.AnID, z.Datum_Dok;
