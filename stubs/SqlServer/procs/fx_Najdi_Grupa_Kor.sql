-- Stand-in for SQL Server: procedure fx_Najdi_Grupa_Kor @NIme_User, @Sifra_GrKor OUTPUT,
-- @Moze_Najava OUTPUT. The privilege group of a user and whether the group may log in.
SELECT g.Sifra_GrKor AS Sifra_GrKor, g.Moze_Najava AS Moze_Najava
FROM Priv_GrKor_User u JOIN Priv_GrKor g ON g.Sifra_GrKor = u.Sifra_GrKor
WHERE u.NIme_User = @NIme_User;
