-- Stand-in for SQL Server: procedure sp_ProveriDaliPostoiKarakt @Ime (BazaKarakt, the formulas of
-- MaskFormulaDef): Postoi 'D' when a characteristic has the short tag @Ime, else 'N'.
SELECT CASE WHEN EXISTS (SELECT 1 FROM Karakterist WHERE SkrOzn = @Ime) THEN 'D' ELSE 'N' END AS Postoi;
