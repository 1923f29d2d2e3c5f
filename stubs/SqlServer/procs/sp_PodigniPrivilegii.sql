-- Stand-in for SQL Server: procedure sp_PodigniPrivilegii @Sifra_GrKor, the privileges of a role.
SELECT Operacija, Gener_Moze, Vnes, Izmena, Brisenje, Pregled FROM Privilegii WHERE Sifra_GrKor = @Sifra_GrKor ORDER BY rowid;
