-- Stand-in for SQL Server: procedure sp_SaldoKom @Sifra_Kup, @Kto, @TolerDenaSaldoDosp, @Saldo
-- OUTPUT, @SaldoDosp OUTPUT (UnvFin.SaldoKup: the client's balance a-matdok shows beside the client
-- when Konfig prik_saldo_vednas is set, the orders, the register, the client pop-up; the invoice
-- print): debit less credit of the client's documents (KomintDok) on account @Kto (any when
-- NULL), and of that the part due @TolerDenaSaldoDosp days before today or earlier.
SELECT COALESCE(SUM(Dolzi - Pobaruva), 0) AS Saldo,
       COALESCE(SUM(CASE WHEN date(Datum_Dosp, COALESCE(@TolerDenaSaldoDosp, 0) || ' days') <= date('now')
                         THEN Dolzi - Pobaruva ELSE 0 END), 0) AS SaldoDosp
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (@Kto IS NULL OR Kto = @Kto);
