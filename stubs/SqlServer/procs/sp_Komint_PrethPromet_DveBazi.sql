-- Stand-in for SQL Server: procedure sp_Komint_PrethPromet_DveBazi (IzvFin.KartIOS with "Paralelna
-- baza", Konfig Paralelna_Baza, from a date on): the client's turnover before the dates asked in
-- this database and in the parallel database @Baza2 (the documents of sp_KartIOS_Komint_DveBazi) in
-- the outputs @Dolzi, @Pobaruva, @Plateno_Dolzi, @Plateno_Pobar, @DolziNeg and @PobaruvaNeg.
-- The stand-in keeps one database, wtrg: the parallel database @Baza2 adds documents only when it
-- names that one (then each comes twice, once from each, as on a server where it would be read
-- from both).
SELECT COALESCE(SUM(CASE WHEN Dolzi > 0 THEN Dolzi ELSE 0 END), 0) AS Dolzi,
       COALESCE(SUM(CASE WHEN Pobaruva > 0 THEN Pobaruva ELSE 0 END), 0) AS Pobaruva,
       COALESCE(SUM(Plateno_Dolzi), 0) AS Plateno_Dolzi, COALESCE(SUM(Plateno_Pobar), 0) AS Plateno_Pobar,
       COALESCE(SUM(CASE WHEN Dolzi < 0 THEN Dolzi ELSE 0 END), 0) AS DolziNeg,
       COALESCE(SUM(CASE WHEN Pobaruva < 0 THEN Pobaruva ELSE 0 END), 0) AS PobaruvaNeg
FROM (SELECT k.*, 1 AS KojaBaza, 'wtrg' AS ImeBaza FROM KomintDok k
      UNION ALL SELECT k.*, 2, @Baza2 FROM KomintDok k WHERE lower(@Baza2) = 'wtrg') k
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat);
