-- Stand-in for SQL Server: procedure sp_ZacuvajKrsVaznost (BazaKrsVaznost.DodatnoNov, a-krsvaznost):
-- one currency's rates from the date @Datum (a save first deletes the date's rows).
INSERT INTO KrsVaznost (Datum, SImeVal, KursKupoven, KursProdazen, KursSreden, KursPazaren)
VALUES (date(@Datum), CAST(@SImeVal AS INTEGER), @KursKupoven, @KursProdazen, @KursSreden, @KursPazaren);
