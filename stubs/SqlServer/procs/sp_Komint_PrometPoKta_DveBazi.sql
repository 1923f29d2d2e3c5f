-- Stand-in for SQL Server: procedure sp_Komint_PrometPoKta_DveBazi (IzvFin.KartIOS, the card's
-- subreport with "Paralelna baza", Konfig Paralelna_Baza): the client's debit, credit and balance
-- per database (kojabaza 1 this one, 2 the parallel database @Baza2) and account over the card's
-- documents.
-- The stand-in keeps one database, wtrg: the parallel database @Baza2 adds documents only when it
-- names that one (then each comes twice, once from each, as on a server where it would be read
-- from both).
SELECT KojaBaza AS kojabaza, Kto AS kto, COALESCE(n.ImeAnal, '') AS imeanal, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva, SUM(Dolzi) - SUM(Pobaruva) AS saldo
FROM (SELECT k.*, 1 AS KojaBaza FROM KomintDok k
      UNION ALL SELECT k.*, 2 FROM KomintDok k WHERE lower(@Baza2) = 'wtrg') k
LEFT JOIN Anal n ON n.Kto_Anal = k.Kto
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
GROUP BY KojaBaza, Kto ORDER BY KojaBaza, Kto;
