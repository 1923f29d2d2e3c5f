-- Stand-in for SQL Server: procedure SP_ZacuvajTipKartKor (BazaTipKartKor, a-tipkartkor): a new
-- kind of loyalty card with its terms.
INSERT INTO TipKartKor (Sifra_TipKartKor, Ime_TipKartKor, DaliKredit, Sifra_CeniKartKor, Fix_Popust, PrefixKod, DaliPersDetali)
VALUES (@Sifra_TipKartKor, @ImeKartKor, @DaliKredit, @Sifra_CeniKartKor, @Fix_Popust, @PrefixKod, @DaliPersDetali);
