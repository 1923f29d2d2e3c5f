-- Stand-in for SQL Server: procedure sp_OcekuvRealizPoKomint (IzvFin.OcekRealiz, PodgOcekRealiz
-- a-ocek_realiz: the expected realisation): the open documents of buyers (@Sifra_Za 1) or suppliers
-- (2), view KomintDok, falling due between @DatumOd and @DatumDo, with what is still open of each;
-- by unit, client range, account and sales reps (@Koi_Pat).
SELECT Sifra_Kup AS sifra_kup, ImeKup AS imekup, Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp,
       (Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar)) * CASE WHEN Sifra_Za = '2' THEN -1 ELSE 1 END AS ocekuvano
FROM KomintDok
WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
  AND (@DatumOd IS NULL OR Datum_Dosp >= date(@DatumOd)) AND (@DatumDo IS NULL OR Datum_Dosp <= date(@DatumDo))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Sifra_KupOd IS NULL OR Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR Sifra_Kup <= @Sifra_KupDo)
  AND (@Kto IS NULL OR Kto = @Kto)
  AND (@Koi_Pat IS NULL OR ',' || replace(replace(@Koi_Pat, '''', ''), ' ', '') || ',' LIKE '%,' || Sifra_Pat || ',%')
ORDER BY Datum_Dosp, Sifra_Kup;
