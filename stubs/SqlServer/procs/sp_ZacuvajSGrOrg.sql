-- Stand-in for SQL Server: procedure sp_ZacuvajSGrOrg (BazaGrOrg, a-grorg): one unit of the group.
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES (@Sif_grorg, @Sifra_oe);
