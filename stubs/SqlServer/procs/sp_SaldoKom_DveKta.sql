-- Stand-in for SQL Server: procedure sp_SaldoKom_DveKta @Sifra_Kup, @Kto, @Kto2, @Saldo OUTPUT
-- (UnvFin.SaldoKup2Konta; the buyer's order shows it as the guarantee, account 231003): the
-- client's balance, debit less credit, of its documents on the account @Kto and, when given, @Kto2.
SELECT COALESCE(SUM(Dolzi - Pobaruva), 0) AS Saldo FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (Kto = @Kto OR Kto = @Kto2);
