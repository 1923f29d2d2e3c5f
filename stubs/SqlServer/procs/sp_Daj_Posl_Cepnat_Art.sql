-- Stand-in for SQL Server: procedure sp_Daj_Posl_Cepnat_Art @Sifra_Art OUTPUT (UnvMater.DajPoslCepnatArt;
-- a-katart's "copy the declaration from an article", the dialog's article put first): the article
-- entered last (KatArt's latest row) that holds a declaration (KatArt.DeklArt); empty when none.
SELECT COALESCE((SELECT Sifra_Art FROM KatArt WHERE TRIM(IFNULL(DeklArt, '')) <> '' ORDER BY rowid DESC LIMIT 1), '') AS Sifra_Art;
