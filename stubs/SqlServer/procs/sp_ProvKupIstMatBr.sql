-- Stand-in for SQL Server: procedure sp_ProvKupIstMatBr @MatBr, @Sifra_KupTek, @Sifra_Kup OUTPUT
-- (BazaKomint.ProveriDuplMaticen, a-komint's save: another client with the same registration
-- number): the code of another stored client with registration number @MatBr (compared as SQL
-- Server's collation does, ignoring case and trailing blanks); none leaves @Sifra_Kup as sent.
SELECT Sifra_Kup FROM Komint
WHERE rtrim(CAST(MatBr AS TEXT)) = rtrim(@MatBr) COLLATE NOCASE AND Sifra_Kup <> rtrim(IFNULL(@Sifra_KupTek, ''))
ORDER BY Sifra_Kup LIMIT 1;
