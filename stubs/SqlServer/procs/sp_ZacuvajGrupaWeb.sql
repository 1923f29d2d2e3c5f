-- Stand-in for SQL Server: procedure sp_ZacuvajGrupaWeb (BazaGrupaWeb, a-grupaweb): a new web shop group.
INSERT INTO GrupaWeb (Sifra_GrWeb, Ime_GrWeb) VALUES (@Sifra_GrWeb, @Ime_GrWeb);
