-- Stand-in for SQL Server: procedure sp_ExpVirSto (a-virman, PodgVirman's button for Stopanska banka, shown with Konfig
-- ExpVirZaBanka holding STO): the payment orders dated (Dat_Dok) @Datum_od to @Datum_Do that are paid
-- from an account of that bank (the payer's account Ska_Nal begins with its code 200) go into
-- [##TmpSTO], which the program then writes out with bcp (NalSB<ddMMyy>.txt); with @ZbirnoPoKom 'D' one row a
-- recipient and account (the orders' count and total), else one row an order.
DROP TABLE IF EXISTS [##TmpSTO];
CREATE TABLE [##TmpSTO] AS
SELECT v.Ska_Nal, IFNULL(n.ImeKup, v.Sifra_Nal) AS ImeNal, v.Ska_Prim, IFNULL(p.ImeKup, v.Sifra_Prim) AS ImePrim, v.Banka_Prim,
       CASE WHEN @ZbirnoPoKom = 'D' THEN COUNT(*) ELSE 1 END AS BrNal, printf('%.2f', SUM(v.Iznos)) AS Iznos,
       CASE WHEN @ZbirnoPoKom = 'D' AND COUNT(*) > 1 THEN '' ELSE MAX(IFNULL(v.Cel, '')) END AS Cel,
       CASE WHEN @ZbirnoPoKom = 'D' AND COUNT(*) > 1 THEN '' ELSE MAX(IFNULL(v.Pov_Prim, '')) END AS Pov_Prim,
       MAX(IFNULL(v.Sifra, '')) AS Sifra, strftime('%d%m%Y', MAX(IFNULL(v.Dat_Val, v.Dat_Dok))) AS Dat_Val
FROM Virmani v LEFT JOIN Komint n ON n.Sifra_Kup = v.Sifra_Nal LEFT JOIN Komint p ON p.Sifra_Kup = v.Sifra_Prim
WHERE replace(v.Ska_Nal, '-', '') LIKE '200%'
  AND (@Datum_od IS NULL OR v.Dat_Dok >= date(@Datum_od)) AND (@Datum_Do IS NULL OR v.Dat_Dok < date(@Datum_Do, '+1 day'))
GROUP BY v.Ska_Nal, CASE WHEN @ZbirnoPoKom = 'D' THEN v.Sifra_Prim || '|' || IFNULL(v.Ska_Prim, '') ELSE v.VirID END
ORDER BY MIN(v.VirID);
