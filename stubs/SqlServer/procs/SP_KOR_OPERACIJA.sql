-- Stand-in for SQL Server: procedure SP_KOR_OPERACIJA @sifra_kor, @operacija and the outputs
-- @gener_moze, @vnes, @izmena, @brisenje, @pregled. The rights of a user for one operation
-- code: the row with that code, else the first pattern that matches it.
SELECT Gener_Moze AS gener_moze, Vnes AS vnes, Izmena AS izmena, Brisenje AS brisenje, Pregled AS pregled
FROM Kor_Operacija
WHERE Sifra_Kor = @sifra_kor AND @operacija LIKE Operacija
ORDER BY Operacija = @operacija DESC, rowid
LIMIT 1;
