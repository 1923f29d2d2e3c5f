-- Stand-in for SQL Server: procedure sp_OcekuvRealizPoKomint_Skala (IzvFin.OcekRealiz,
-- a-ocek_realiz "Po skala", on the screen): per client of the side @Sifra_Za (1 buyers, 2
-- suppliers) what is still open of its documents (view KomintDok) on @DatumPresm, split by when it
-- falls due: already due (dospeano), then within each step of the scale (@KojaSkala 1: 15, 30, 60,
-- 90 and 120 days; 2: 1, 2, 3, 4 and 5 months) and later (posle); by unit, client range, account,
-- sales reps (@Koi_Pat: the document's, with @KomercKako T the client's present one) and client type; @PoIOS D only the documents dated up to @DatumPresm.
-- @DatumOd and @DatumDo are never sent to it: by the scale the screen sends @DatumPresm instead
-- (IzvFin.OcekRealiz); the range goes to sp_OcekuvRealizPoKomint.
WITH d AS (
    SELECT Sifra_Kup, ImeKup, Datum_Dosp,
           (Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar)) * CASE WHEN Sifra_Za = '2' THEN -1 ELSE 1 END AS Iznos,
           CASE WHEN COALESCE(@KojaSkala, '1') = '2' THEN date(@DatumPresm, '+1 months') ELSE date(@DatumPresm, '+15 days') END AS g1,
           CASE WHEN COALESCE(@KojaSkala, '1') = '2' THEN date(@DatumPresm, '+2 months') ELSE date(@DatumPresm, '+30 days') END AS g2,
           CASE WHEN COALESCE(@KojaSkala, '1') = '2' THEN date(@DatumPresm, '+3 months') ELSE date(@DatumPresm, '+60 days') END AS g3,
           CASE WHEN COALESCE(@KojaSkala, '1') = '2' THEN date(@DatumPresm, '+4 months') ELSE date(@DatumPresm, '+90 days') END AS g4,
           CASE WHEN COALESCE(@KojaSkala, '1') = '2' THEN date(@DatumPresm, '+5 months') ELSE date(@DatumPresm, '+120 days') END AS g5
    FROM KomintDok k
    WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
      AND (COALESCE(@PoIOS, 'N') <> 'D' OR Datum_Dok <= @DatumPresm)
      AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@Sifra_KupOd IS NULL OR Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR Sifra_Kup <= @Sifra_KupDo)
      AND (@Kto IS NULL OR Kto = @Kto)
      AND (@Koi_Pat IS NULL OR ',' || replace(replace(@Koi_Pat, '''', ''), ' ', '') || ',' LIKE '%,' ||
           CASE WHEN @KomercKako = 'T' THEN (SELECT m.Sifra_Pat FROM Komint m WHERE m.Sifra_Kup = k.Sifra_Kup) ELSE Sifra_Pat END || ',%')
      AND (@TipKup IS NULL OR EXISTS (SELECT 1 FROM Komint m WHERE m.Sifra_Kup = k.Sifra_Kup AND m.TipKup = @TipKup))
)
SELECT Sifra_Kup AS sifra_kup, MAX(ImeKup) AS imekup,
       SUM(CASE WHEN Datum_Dosp <= date(@DatumPresm) THEN Iznos ELSE 0 END) AS dospeano,
       SUM(CASE WHEN Datum_Dosp > date(@DatumPresm) AND Datum_Dosp <= g1 THEN Iznos ELSE 0 END) AS skala1,
       SUM(CASE WHEN Datum_Dosp > g1 AND Datum_Dosp <= g2 THEN Iznos ELSE 0 END) AS skala2,
       SUM(CASE WHEN Datum_Dosp > g2 AND Datum_Dosp <= g3 THEN Iznos ELSE 0 END) AS skala3,
       SUM(CASE WHEN Datum_Dosp > g3 AND Datum_Dosp <= g4 THEN Iznos ELSE 0 END) AS skala4,
       SUM(CASE WHEN Datum_Dosp > g4 AND Datum_Dosp <= g5 THEN Iznos ELSE 0 END) AS skala5,
       SUM(CASE WHEN Datum_Dosp > g5 THEN Iznos ELSE 0 END) AS posle,
       SUM(Iznos) AS vkupno
FROM d GROUP BY Sifra_Kup ORDER BY Sifra_Kup;
