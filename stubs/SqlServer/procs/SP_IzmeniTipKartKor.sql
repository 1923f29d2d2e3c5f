-- Stand-in for SQL Server: procedure SP_IzmeniTipKartKor (BazaTipKartKor, a-tipkartkor): a kind of
-- loyalty card changed.
UPDATE TipKartKor SET Ime_TipKartKor = @ImeKartKor, DaliKredit = @DaliKredit, Sifra_CeniKartKor = @Sifra_CeniKartKor,
    Fix_Popust = @Fix_Popust, PrefixKod = @PrefixKod, DaliPersDetali = @DaliPersDetali
WHERE Sifra_TipKartKor = @Sifra_TipKartKor;
