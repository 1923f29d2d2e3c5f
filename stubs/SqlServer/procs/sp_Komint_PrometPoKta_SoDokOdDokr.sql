-- Stand-in for SQL Server: procedure sp_Komint_PrometPoKta_SoDokOdDokr (IzvFin.KartIOS, the card's
-- subreport with Konfig KartKomint_PrikGot D): the client's debit, credit and balance per account
-- over the card's documents, the financial (izvor F) and the material ones (Dokr, M) apart.
SELECT Izvor AS izvor, Kto AS kto, COALESCE(n.ImeAnal, '') AS imeanal, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva, SUM(Dolzi) - SUM(Pobaruva) AS saldo
FROM KomintDok k LEFT JOIN Anal n ON n.Kto_Anal = k.Kto
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
GROUP BY Izvor, Kto ORDER BY Izvor, Kto;
