-- Stand-in for SQL Server: procedure sp_BrisiPrivilegii @Sifra_GrKor, removes a role's privileges.
DELETE FROM Privilegii WHERE Sifra_GrKor = @Sifra_GrKor;
