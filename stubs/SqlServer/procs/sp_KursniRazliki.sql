-- Stand-in for SQL Server: procedure sp_KursniRazliki, the exchange differences of the clients'
-- documents in currency @valuta up to @Datum_Do (ObrKursniRazl, a-kursnirazl): per client, side
-- (Sifra_Za 1 buyer, 2 supplier, @Sifra_Za K or D) and account the balance in the currency
-- (SaldoDev) and in denars as posted (SaldoDen), both debit minus credit, and the currency
-- balance at the middle rate of the exchange list on @Datum_Do (SaldoDenKurs).
SELECT a.Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup, a.Sifra_Za, a.Kto,
       SUM(a.Dev_Dolzi - a.Dev_Pobaruva) AS SaldoDev, SUM(a.Dolzi - a.Pobaruva) AS SaldoDen,
       ROUND(SUM(a.Dev_Dolzi - a.Dev_Pobaruva) * IFNULL((SELECT r.KursSreden FROM KrsVaznost r WHERE r.SImeVal = @valuta
             AND r.Datum < date(@Datum_Do, '+1 day') ORDER BY r.Datum DESC LIMIT 1), 0), 2) AS SaldoDenKurs
FROM ANFINDOK a LEFT JOIN Komint k ON k.Sifra_Kup = a.Sifra_Kup
WHERE a.KojaVal = @valuta AND a.Datum_Dok < date(@Datum_Do, '+1 day')
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Kup_Od IS NULL OR a.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR a.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Za IS NULL OR a.Sifra_Za = CASE @Sifra_Za WHEN 'K' THEN '1' WHEN 'D' THEN '2' ELSE @Sifra_Za END)
GROUP BY a.Sifra_Kup, a.Sifra_Za, a.Kto
ORDER BY a.Sifra_Za, a.Sifra_Kup, a.Kto;
