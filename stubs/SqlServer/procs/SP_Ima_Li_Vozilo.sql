-- Stand-in for SQL Server: procedure SP_Ima_Li_Vozilo, whether an article is a stored vehicle:
-- @KolkuGiIma, the count of its vehicle rows.
SELECT COUNT(*) AS KolkuGiIma FROM Vozila WHERE Sifra_Art = @Sifra_Art;
