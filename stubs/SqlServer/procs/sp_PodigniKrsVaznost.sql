-- Stand-in for SQL Server: procedure sp_PodigniKrsVaznost (BazaKrsVaznost, MaskKrsVaznost
-- a-krsvaznost: the exchange list of a date): the rates stored for the date @Datum, one row per
-- currency with its short name (KrsLista).
SELECT v.SImeVal, COALESCE(l.ImeVal, '') AS ImeVal, v.KursKupoven, v.KursProdazen, v.KursSreden, v.KursPazaren
FROM KrsVaznost v LEFT JOIN KrsLista l ON l.SImeVal = v.SImeVal
WHERE date(v.Datum) = date(@Datum)
ORDER BY v.SImeVal;
