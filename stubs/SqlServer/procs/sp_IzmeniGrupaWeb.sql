-- Stand-in for SQL Server: procedure sp_IzmeniGrupaWeb (BazaGrupaWeb, a-grupaweb): a changed web shop group.
UPDATE GrupaWeb SET Ime_GrWeb = @Ime_GrWeb WHERE Sifra_GrWeb = @Sifra_GrWeb;
