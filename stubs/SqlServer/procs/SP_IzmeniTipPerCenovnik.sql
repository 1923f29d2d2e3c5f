-- Stand-in for SQL Server: procedure SP_IzmeniTipPerCenovnik, a changed type of periodic price
-- list (a-tippercen, BazaTipPerCenovnik.ParamIzm).
UPDATE TipPerCenovnik SET ImeTipC = @ImeTipC, Prioritet = COALESCE(@Prioritet, 0), TipCen = @TipCen, DanCeni = @DanCeni,
    Zaokr_ZC = @Zaokr_ZC WHERE Sifra_TipC = rtrim(@Sifra_TipC);
