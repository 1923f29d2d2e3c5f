-- Stand-in for SQL Server: procedure sp_AnalKasoviDok (IzvFin.AnalKasoviDok, a-anal_kasovi): the cash
-- entries of journal type @Sifra_Nal (all when NULL) within the statements' dates and numbers, the
-- entries' dates, clients, account, cash group and unit given; ordered (@Podred) by account (A),
-- client (K), cash group (G) or statement and number (D); with @Group 'D' one row per that key with
-- its sums. Output @Preth_Sost: the balance of the entries before the period's start.
DROP TABLE IF EXISTS temp.AnalKas;
CREATE TEMP TABLE AnalKas AS
SELECT k.Sifra_Nal, k.Broj_Nal, n.Datum_Nal, k.P_I, k.Broj_Dok, k.Dod_Datum, k.Kto_Anal, k.Sifra_Kup, IFNULL(m.ImeKup, '') AS ImeKup,
       IFNULL(k.KasaGrupa, '') AS KasaGrupa, k.Sifra_OE, k.Opis, k.Dolzi AS Primeno, k.Pobaruva AS Isplateno,
       CASE @Podred WHEN 'A' THEN k.Kto_Anal WHEN 'K' THEN IFNULL(k.Sifra_Kup, '') WHEN 'G' THEN IFNULL(k.KasaGrupa, '') ELSE '' END AS Kluc
FROM KasStav k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
LEFT JOIN Nalozi n ON n.Sifra_Nal = k.Sifra_Nal AND n.Broj_Nal = k.Broj_Nal
WHERE (@Sifra_Nal IS NULL OR k.Sifra_Nal = @Sifra_Nal)
  AND (@Sifra_KupOd IS NULL OR k.Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR k.Sifra_Kup <= @Sifra_KupDo)
  AND (@Kto_Anal IS NULL OR k.Kto_Anal = @Kto_Anal) AND (@KasaGrupa IS NULL OR k.KasaGrupa = @KasaGrupa)
  AND (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE);
SELECT Kluc, Broj_Nal, Datum_Nal, P_I, Broj_Dok, Dod_Datum, Kto_Anal, Sifra_Kup, ImeKup, KasaGrupa, Opis, Primeno, Isplateno
FROM temp.AnalKas
WHERE IFNULL(@Group, 'N') <> 'D'
  AND (@DatumNalOd IS NULL OR Datum_Nal >= date(@DatumNalOd)) AND (@DatumNalDo IS NULL OR Datum_Nal < date(@DatumNalDo, '+1 day'))
  AND (@Datum_DokOd IS NULL OR Dod_Datum >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR Dod_Datum < date(@Datum_DokDo, '+1 day'))
  AND (@Broj_NalOd IS NULL OR Broj_Nal >= @Broj_NalOd) AND (@Broj_NalDo IS NULL OR Broj_Nal <= @Broj_NalDo)
UNION ALL
SELECT Kluc, NULL, NULL, NULL, NULL, NULL, MIN(Kto_Anal), MIN(Sifra_Kup), MIN(ImeKup), MIN(KasaGrupa), NULL, SUM(Primeno), SUM(Isplateno)
FROM temp.AnalKas
WHERE @Group = 'D'
  AND (@DatumNalOd IS NULL OR Datum_Nal >= date(@DatumNalOd)) AND (@DatumNalDo IS NULL OR Datum_Nal < date(@DatumNalDo, '+1 day'))
  AND (@Datum_DokOd IS NULL OR Dod_Datum >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR Dod_Datum < date(@Datum_DokDo, '+1 day'))
  AND (@Broj_NalOd IS NULL OR Broj_Nal >= @Broj_NalOd) AND (@Broj_NalDo IS NULL OR Broj_Nal <= @Broj_NalDo)
GROUP BY Kluc
ORDER BY 1, 2, 5;
SELECT IFNULL(SUM(Primeno - Isplateno), 0) AS Preth_Sost FROM temp.AnalKas
WHERE (@DatumNalOd IS NOT NULL AND Datum_Nal < date(@DatumNalOd)) OR (@Datum_DokOd IS NOT NULL AND Dod_Datum < date(@Datum_DokOd))
   OR (@Broj_NalOd IS NOT NULL AND Broj_Nal < @Broj_NalOd);
