-- Stand-in for SQL Server: procedure sp_BrisiDefNormi, deletes the norms of a machine and operation.
DELETE FROM DefNormi WHERE Sifra_Mas = @Sifra_Mas AND Sifra_Op = @Sifra_Op;
