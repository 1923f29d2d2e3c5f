-- Stand-in for SQL Server: procedure sp_BrisiCenGrOrgSoGrOrg, all prices of a group of units
-- (a-cengrorg1: an edit deletes them before the rows are written again).
DELETE FROM CenGrOrg WHERE Sif_GrOrg = @Sif_GrOrg;
