-- Stand-in for SQL Server: procedure SP_PregledKBanki @Sifra_Kup (UnvKomBanki, the bank-account
-- lists of a-virman and the sales screens when Konfig kom_banki_sifr is D): the client's bank
-- accounts (KBanki) in their order, with the bank's name (Banki).
SELECT k.RbrBan, k.ZiroSka, COALESCE(b.ImeBanka, '') AS ImeBanka, COALESCE(k.ImeKor, '') AS ImeKor, k.Sifra_Ban, k.IBAN
FROM KBanki k LEFT JOIN Banki b ON b.Sifra_Ban = k.Sifra_Ban
WHERE k.Sifra_Kup = @Sifra_Kup
ORDER BY k.RbrBan;
