-- Stand-in for SQL Server: procedure sp_PodigniKBankiSite @Sifra_Kup: the client's bank accounts in
-- their order (BazaKomint.PodigniSiteKBanki). The stand-in holds no table of banks, so the bank's
-- name is empty.
SELECT Sifra_Ban, '' AS ImeBanka, RbrBan, ZiroSka, ImeKor, IBAN FROM KBanki WHERE Sifra_Kup = @Sifra_Kup ORDER BY RbrBan;
