-- Stand-in for SQL Server: procedure sp_PregledTransNal (a-pregl_transpnal, IzvNal.PreglTranspNal): the
-- transport orders of a unit, number and date range, carrier and vehicle type, one row per carried
-- document, with the buyer's city (@Koi_Gradovi a comma list of cities, kept or with @KF_Gradovi 'D'
-- left out) and the carriage price of the vehicle type for the order's distance (CenVidVozila).
SELECT n.Sifra_OE, n.Broj_Trans, n.Datum_TransNal, n.Sifra_Prev, p.ImePrev, n.Vozilo, n.Sifra_Vid_Voz, v.Ime_Vid_Voz, n.Vozac,
       n.Krajna_Dest, n.Oddalecenost, n.Br_istov_Mesta, d.Sifra_oe AS OEDok, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, IFNULL(d.Toc200, 0) AS Toc200, d.Sifra_Kup, k.ImeKup, k.Sifra_Grad, s.Opis,
       IFNULL((SELECT c.Cena FROM CenVidVozila c WHERE c.Sifra_Vid_Voz = n.Sifra_Vid_Voz AND c.KM >= n.Oddalecenost ORDER BY c.KM LIMIT 1), 0) AS Cena_Prevoz
FROM TransNal n
JOIN TransNalStav s ON s.Sifra_OE = n.Sifra_OE AND s.Broj_Trans = n.Broj_Trans
JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Prevoznik p ON p.Sifra_Prev = n.Sifra_Prev
LEFT JOIN VidVozila v ON v.Sifra_Vid_Voz = n.Sifra_Vid_Voz
WHERE (@Sifra_OE IS NULL OR n.Sifra_OE = @Sifra_OE)
  AND (@Broj_TransOd IS NULL OR n.Broj_Trans >= @Broj_TransOd) AND (@Broj_TransDo IS NULL OR n.Broj_Trans <= @Broj_TransDo)
  AND (@Datum_TransNalOd IS NULL OR date(n.Datum_TransNal) >= date(@Datum_TransNalOd))
  AND (@Datum_TransNalDo IS NULL OR date(n.Datum_TransNal) <= date(@Datum_TransNalDo))
  AND (@Sifra_Prev IS NULL OR n.Sifra_Prev = @Sifra_Prev) AND (@Sifra_Vid_Voz IS NULL OR n.Sifra_Vid_Voz = @Sifra_Vid_Voz)
  AND (@Koi_Gradovi IS NULL OR (instr(',' || @Koi_Gradovi || ',', ',' || IFNULL(k.Sifra_Grad, '') || ',') > 0) = (@KF_Gradovi <> 'D'))
ORDER BY n.Sifra_OE, n.Broj_Trans, d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
