-- Stand-in for SQL Server: procedure SP_ZacuvajTipPerCenovnik, a new type of periodic price list
-- (a-tippercen, BazaTipPerCenovnik.ParamNov); its units follow through sp_ZacuvajTipPerCenVaziZa.
INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC)
VALUES (rtrim(@Sifra_TipC), @ImeTipC, COALESCE(@Prioritet, 0), @TipCen, @DanCeni, @Zaokr_ZC);
