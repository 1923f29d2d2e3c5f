-- Stand-in for SQL Server: procedure sp_ProvKupIstDanocen @Danocen, @Sifra_KupTek, @Sifra_Kup OUTPUT
-- (BazaKomint.ProveriDuplDanocen, a-komint's save: another client with the same tax number): the
-- code of another stored client with tax number @Danocen (compared as SQL Server's collation
-- does, ignoring case and trailing blanks); none leaves @Sifra_Kup as sent.
SELECT Sifra_Kup FROM Komint
WHERE rtrim(CAST(Danocen AS TEXT)) = rtrim(@Danocen) COLLATE NOCASE AND Sifra_Kup <> rtrim(IFNULL(@Sifra_KupTek, ''))
ORDER BY Sifra_Kup LIMIT 1;
