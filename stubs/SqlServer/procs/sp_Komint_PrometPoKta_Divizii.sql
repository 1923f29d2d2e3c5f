-- Stand-in for SQL Server: procedure sp_Komint_PrometPoKta_Divizii (IzvFin.KartIOS and
-- IzvFin.DevKart, the card's subreport by divisions, a-kartkup / a-kartdob with Konfig divizspec D
-- or T): the client's debit, credit and balance per division and account over the card's documents,
-- of the division asked.
SELECT k.Sifra_Div AS sifra_div, COALESCE(v.ImeDiv, '') AS imediv, Kto AS kto, COALESCE(n.ImeAnal, '') AS imeanal, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva, SUM(Dolzi) - SUM(Pobaruva) AS saldo
FROM KomintDok k LEFT JOIN Anal n ON n.Kto_Anal = k.Kto LEFT JOIN Divizii v ON CAST(v.Sifra_Div AS TEXT) = k.Sifra_Div
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Div IS NULL OR k.Sifra_Div = CAST(@Sifra_Div AS TEXT))
GROUP BY k.Sifra_Div, Kto ORDER BY k.Sifra_Div, Kto;
