-- Stand-in for SQL Server: procedure SP_IzmeniKBanki (BazaKBanki, a-kbanki): a client's changed bank account.
UPDATE KBanki SET Sifra_Ban = @Sifra_Ban, ZiroSka = @ZiroSka, ImeKor = @ImeKor, IBAN = @IBAN WHERE Sifra_Kup = @Sifra_Kup AND RbrBan = @RbrBan;
