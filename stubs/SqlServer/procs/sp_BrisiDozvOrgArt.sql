-- Stand-in for SQL Server: procedure sp_BrisiDozvOrgArt @Sif_GrOrg (BazaDozvOrgArt, a-dozvorgart):
-- what a group of units may work with, all of it (saving writes it anew).
DELETE FROM DozvOrgArt WHERE Sif_GrOrg = @Sif_GrOrg;
