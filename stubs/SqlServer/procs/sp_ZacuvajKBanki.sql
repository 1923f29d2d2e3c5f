-- Stand-in for SQL Server: procedure sp_ZacuvajKBanki @Sifra_Kup, @Sifra_Ban, @RbrBan, @ZiroSka,
-- @ImeKor, @IBAN: one bank account of the client.
INSERT INTO KBanki (Sifra_Kup, Sifra_Ban, RbrBan, ZiroSka, ImeKor, IBAN) VALUES (@Sifra_Kup, @Sifra_Ban, @RbrBan, @ZiroSka, @ImeKor, @IBAN);
