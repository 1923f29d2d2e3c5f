-- Stand-in for SQL Server: procedure sp_DajKursZaDatum @KojaVal, @Datum and the outputs @Kurs,
-- @KursKupoven, @KursProdazen, @KursPazaren (BazaKrsVaznost.DajKursZaDatum, the currency
-- documents' rate): the rates of currency @KojaVal in the exchange list (KrsVaznost,
-- seed/94-menadzment.sql) last set on or before the date; 0 when there are none.
SELECT IFNULL(r.KursSreden, 0) AS Kurs, IFNULL(r.KursKupoven, 0) AS KursKupoven, IFNULL(r.KursProdazen, 0) AS KursProdazen,
       IFNULL(r.KursPazaren, 0) AS KursPazaren
FROM (SELECT 1) LEFT JOIN (SELECT * FROM KrsVaznost WHERE SImeVal = @KojaVal AND Datum < date(@Datum, '+1 day') ORDER BY Datum DESC LIMIT 1) r;
