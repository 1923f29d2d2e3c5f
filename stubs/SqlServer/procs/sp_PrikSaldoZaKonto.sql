-- Stand-in for SQL Server: procedure sp_PrikSaldoZaKonto @Kto_Anal, @Datum (BazaAnal.SaldoZaKonto,
-- a-gknal's link "m-prik_saldo"): the account's balance (debit less credit) of the journal entries
-- (GStav) up to the journal date shown.
SELECT IFNULL(SUM(Dolzi - Pobaruva), 0) AS Saldo FROM GStav
WHERE Kto_Anal = @Kto_Anal AND date(Datum_Nal) <= date(@Datum);
