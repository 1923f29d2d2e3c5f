-- Stand-in for SQL Server: procedure sp_Komint_PrethPromet_Divizii (IzvFin.KartIOS by divisions,
-- a-kartkup / a-kartdob from a date on, Konfig divizspec D or T): the client's turnover before the
-- dates asked of the division asked (the documents of sp_KartIOS_Komint_Divizii) in the outputs
-- @Dolzi, @Pobaruva, @Plateno_Dolzi, @Plateno_Pobar and the negative amounts @DolziNeg,
-- @PobaruvaNeg.
SELECT COALESCE(SUM(CASE WHEN Dolzi > 0 THEN Dolzi ELSE 0 END), 0) AS Dolzi,
       COALESCE(SUM(CASE WHEN Pobaruva > 0 THEN Pobaruva ELSE 0 END), 0) AS Pobaruva,
       COALESCE(SUM(Plateno_Dolzi), 0) AS Plateno_Dolzi, COALESCE(SUM(Plateno_Pobar), 0) AS Plateno_Pobar,
       COALESCE(SUM(CASE WHEN Dolzi < 0 THEN Dolzi ELSE 0 END), 0) AS DolziNeg,
       COALESCE(SUM(CASE WHEN Pobaruva < 0 THEN Pobaruva ELSE 0 END), 0) AS PobaruvaNeg
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Div IS NULL OR Sifra_Div = CAST(@Sifra_Div AS TEXT));
