-- Stand-in for SQL Server: procedure sp_Pecat_Art_Po_PopisDok @RbrPopis, @Sifra_Oe, @Sifra_Dok,
-- @Dat_PopisDok_Od, @Dat_PopisDok_Do, @Sifra_Kup, @Sifra_Obj (a-matdok's "po datum" take-over with
-- Konfig Prevz_Pecat D, MaskDokr.ZemiCistoOdPecat): per article of the client's stocktaking documents
-- (PopisDok of unit @Sifra_Oe, type @Sifra_Dok, count @RbrPopis, dated in the range; @Sifra_Obj NULL:
-- any object) the quantity on them, the quantity counted and the quantity left, summed.
SELECT Sifra_Art AS Sifra_art, SUM(Kolic) AS Kolic, SUM(Popis) AS Popis, SUM(Ostaveno) AS Ostaveno
FROM PopisDok
WHERE Sifra_Oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER)
  AND RbrPopis = CAST(@RbrPopis AS INTEGER) AND Sifra_Kup = @Sifra_Kup
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = CAST(@Sifra_Obj AS INTEGER))
  AND date(Datum_Dok) BETWEEN date(@Dat_PopisDok_Od) AND date(@Dat_PopisDok_Do)
GROUP BY Sifra_Art
ORDER BY Sifra_Art;
