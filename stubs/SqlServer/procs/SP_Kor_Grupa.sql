-- Stand-in for SQL Server: procedure SP_Kor_Grupa @Sifra_Kor. The database roles of a user,
-- one row each in column Name.
SELECT Name FROM Kor_Grupa WHERE Sifra_Kor = @Sifra_Kor ORDER BY rowid;
