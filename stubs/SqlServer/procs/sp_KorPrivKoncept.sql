-- Stand-in for SQL Server: procedure sp_KorPrivKoncept @Sifra_Kor: the user's privilege concept
-- (BazaPrivKoncept.PrivKonceptZaKor reads the first row): the user's own row, else that of a
-- database role the user is in (Kor_Grupa); none keeps the program's defaults.
SELECT p.* FROM PrivKoncept p LEFT JOIN Kor_Grupa g ON g.Name = p.Sifra_GrKor AND g.Sifra_Kor = @Sifra_Kor
WHERE p.Sifra_Kor = @Sifra_Kor OR g.Sifra_Kor IS NOT NULL
ORDER BY p.Sifra_Kor IS NULL, p.rowid
LIMIT 1;
