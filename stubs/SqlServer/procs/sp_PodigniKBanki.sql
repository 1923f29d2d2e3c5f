-- Stand-in for SQL Server: procedure sp_PodigniKBanki @Sifra_Kup, @RbrBan (BazaKBanki, a-kbanki): the
-- client's bank account of that number; no row when it is not stored.
SELECT Sifra_Kup, RbrBan, Sifra_Ban, ZiroSka, ImeKor, IBAN FROM KBanki WHERE Sifra_Kup = @Sifra_Kup AND RbrBan = @RbrBan;
