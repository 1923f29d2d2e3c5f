-- Stand-in for SQL Server: procedure sp_ZacuvajPrivilegija, one privilege of a role.
INSERT INTO Privilegii (Sifra_GrKor, Operacija, Gener_Moze, Vnes, Izmena, Brisenje, Pregled)
VALUES (@Sifra_GrKor, @Operacija, @Gener_moze, @Vnes, @Izmena, @Brisenje, @Pregled);
