-- Stand-in for SQL Server: procedure sp_lkpSGrOrg @Sif_GrOrg (BazaGrOrg, a-grorg): the group's units.
SELECT Sifra_OE AS Sifra_oe FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg ORDER BY Sifra_OE;
