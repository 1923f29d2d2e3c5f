-- Stand-in for SQL Server: procedure sp_Komint_PrethPromet_Dev (IzvFin.DevKart, the foreign-
-- currency card's and statement's subreport, a-kartkup / a-kartdob): the client's turnover before
-- the dates asked (@Datum_Dok_Do / @Datum_Nal_Do the day before the period), per currency, in
-- denars (Dolzi, Pobaruva: the card's previous balance) and in the currency, of the documents
-- sp_KartIOS_Komint_Dev lists, by side, unit, account, currency and division.
-- @KoiFri (S card, N statement) changes nothing in the sums: both start from the same balance.
SELECT KojaVal AS kojaval, COALESCE(SUM(Dolzi), 0) AS Dolzi, COALESCE(SUM(Pobaruva), 0) AS Pobaruva,
       COALESCE(SUM(Dev_Dolzi), 0) AS Dev_Dolzi, COALESCE(SUM(Dev_Pobaruva), 0) AS Dev_Pobaruva,
       COALESCE(SUM(Dev_Dolzi), 0) - COALESCE(SUM(Dev_Pobaruva), 0) AS Dev_Saldo
FROM FinDok
WHERE Sifra_Kup = @Sifra_Kup AND COALESCE(KojaVal, '') <> '' AND (@KojaVal IS NULL OR KojaVal = @KojaVal)
  AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Kto = @Kto)
  AND (@Sifra_Div IS NULL OR Sifra_Div = CAST(@Sifra_Div AS TEXT))
GROUP BY KojaVal ORDER BY KojaVal;
