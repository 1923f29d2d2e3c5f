-- Stand-in for SQL Server: procedure sp_BrisiPrivKoncept @Sifra_GrKor: removes a role's privilege concept.
DELETE FROM PrivKoncept WHERE Sifra_GrKor = @Sifra_GrKor;
