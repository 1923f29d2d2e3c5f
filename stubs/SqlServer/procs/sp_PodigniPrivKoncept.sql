-- Stand-in for SQL Server: procedure sp_PodigniPrivKoncept @Sifra_GrKor (a-priv-koncept): the
-- privilege concept of a role.
SELECT * FROM PrivKoncept WHERE Sifra_GrKor = @Sifra_GrKor;
