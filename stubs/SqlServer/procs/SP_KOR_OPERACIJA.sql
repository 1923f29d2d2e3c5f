-- Stand-in for SQL Server: procedure SP_KOR_OPERACIJA @sifra_kor, @operacija and the outputs
-- @gener_moze, @vnes, @izmena, @brisenje, @pregled. The rights of a user for one operation
-- code: the privileges of the user's roles (Kor_Grupa, Privilegii; a role that allows all wins
-- over one that does not), else the user's own row with that code, else the first pattern
-- that matches it (Kor_Operacija), else the operation's default (Operacii), else no right.
SELECT gener_moze, vnes, izmena, brisenje, pregled FROM (
    SELECT p.Gener_Moze AS gener_moze, p.Vnes AS vnes, p.Izmena AS izmena, p.Brisenje AS brisenje, p.Pregled AS pregled, 1 AS Red, p.Gener_Moze = 'D' AS Site, p.rowid AS Id
    FROM Privilegii p JOIN Kor_Grupa g ON g.Name = p.Sifra_GrKor
    WHERE g.Sifra_Kor = @sifra_kor AND p.Operacija = @operacija
    UNION ALL
    SELECT Gener_Moze, Vnes, Izmena, Brisenje, Pregled, CASE WHEN Operacija = @operacija THEN 2 ELSE 3 END, 0, rowid
    FROM Kor_Operacija
    WHERE Sifra_Kor = @sifra_kor AND @operacija LIKE Operacija
    UNION ALL
    SELECT Dozv_Def, NULL, NULL, NULL, NULL, 4, 0, 0 FROM Operacii WHERE Operacija = @operacija
    UNION ALL
    SELECT 'N', 'N', 'N', 'N', 'N', 5, 0, 0
)
ORDER BY Red, Site DESC, Id
LIMIT 1;
