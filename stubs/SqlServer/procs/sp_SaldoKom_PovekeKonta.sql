-- Stand-in for SQL Server: procedure sp_SaldoKom_PovekeKonta @Sifra_Kup, @Kto, @Saldo OUTPUT,
-- @SaldoDosp OUTPUT, @VkDolzi OUTPUT (IzvMater.PromArt.vb PromArt; a-promart for one partner, valued, with
-- Konfig Saldo2VoPromArt D: the balances printed under the turnover): the partner's balance, debit
-- less credit of its documents (KomintDok) on the accounts of the list @Kto (Konfig Konta2VoPromArt,
-- e.g. "1200,1201"; every account when NULL), of that the part due by today, and its whole debit.
SELECT COALESCE(SUM(Dolzi - Pobaruva), 0) AS Saldo,
       COALESCE(SUM(CASE WHEN date(Datum_Dosp) <= date('now') THEN Dolzi - Pobaruva ELSE 0 END), 0) AS SaldoDosp,
       COALESCE(SUM(Dolzi), 0) AS VkDolzi
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup
  AND (@Kto IS NULL OR ',' || REPLACE(REPLACE(@Kto, ' ', ''), '''', '') || ',' LIKE '%,' || Kto || ',%');
