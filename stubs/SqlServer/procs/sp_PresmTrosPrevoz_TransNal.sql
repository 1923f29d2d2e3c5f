-- Stand-in for SQL Server: procedure sp_PresmTrosPrevoz_TransNal @Sifra_Oe, @Broj_TransOd,
-- @Broj_TransDo, @Datum_TransNalOd, @Datum_TransNalDo, @Sifra_Vid_Voz, @Sif_Grad_Glaven, @Kurs
-- (IzvNal.PreglTranspNal, the cost subreport of the transport orders' list a-pregl_transpnal): one
-- row per transport order of the filters with its distance and the carriage price of its vehicle
-- type for that distance (CenVidVozila, as sp_PregledTransNal gives it), also in the currency of
-- @Kurs, and how many of its documents go to buyers in the main city @Sif_Grad_Glaven.
SELECT n.Sifra_OE, n.Broj_Trans, n.Datum_TransNal, n.Sifra_Vid_Voz, v.Ime_Vid_Voz, n.Oddalecenost, n.Br_istov_Mesta,
       IFNULL((SELECT c.Cena FROM CenVidVozila c WHERE c.Sifra_Vid_Voz = n.Sifra_Vid_Voz AND c.KM >= n.Oddalecenost ORDER BY c.KM LIMIT 1), 0) AS Cena_Prevoz,
       ROUND(IFNULL((SELECT c.Cena FROM CenVidVozila c WHERE c.Sifra_Vid_Voz = n.Sifra_Vid_Voz AND c.KM >= n.Oddalecenost ORDER BY c.KM LIMIT 1), 0)
             / (CASE WHEN IFNULL(@Kurs, 0) > 0 THEN @Kurs ELSE 1 END), 2) AS Cena_Prevoz_Dev,
       (SELECT COUNT(*) FROM TransNalStav s JOIN Dokr d ON d.DokrID = s.DokrID JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
        WHERE s.Sifra_OE = n.Sifra_OE AND s.Broj_Trans = n.Broj_Trans AND k.Sifra_Grad = @Sif_Grad_Glaven) AS Dok_Glaven_Grad
FROM TransNal n
LEFT JOIN VidVozila v ON v.Sifra_Vid_Voz = n.Sifra_Vid_Voz
WHERE (@Sifra_Oe IS NULL OR n.Sifra_OE = @Sifra_Oe)
  AND (@Broj_TransOd IS NULL OR n.Broj_Trans >= @Broj_TransOd) AND (@Broj_TransDo IS NULL OR n.Broj_Trans <= @Broj_TransDo)
  AND (@Datum_TransNalOd IS NULL OR date(n.Datum_TransNal) >= date(@Datum_TransNalOd))
  AND (@Datum_TransNalDo IS NULL OR date(n.Datum_TransNal) <= date(@Datum_TransNalDo))
  AND (@Sifra_Vid_Voz IS NULL OR n.Sifra_Vid_Voz = @Sifra_Vid_Voz)
ORDER BY n.Sifra_OE, n.Broj_Trans;
