-- Stand-in for SQL Server: procedure sp_ZacuvajCeniPlanski, one planned price of a group's list.
INSERT INTO CeniPlanski (Sif_GrOrg, Vazi_Od, Sifra_Art, Cena, DanCena) VALUES (@Sif_GrOrg, @Vazi_Od, @Sifra_Art, @Cena, @DanCena);
