-- Stand-in for SQL Server: procedure sp_SaldoDob @Sifra_Kup, @Kto, @Saldo OUTPUT, @SaldoDosp OUTPUT
-- (PodgVirman, a-virman: F10 in the payee's field puts the amount due): what is owed to the
-- supplier, credit less debit of its documents (KomintDok) on account @Kto (any when NULL), and of
-- that the part due by today.
SELECT COALESCE(SUM(Pobaruva - Dolzi), 0) AS Saldo,
       COALESCE(SUM(CASE WHEN date(Datum_Dosp) <= date('now') THEN Pobaruva - Dolzi ELSE 0 END), 0) AS SaldoDosp
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (@Kto IS NULL OR Kto = @Kto);
