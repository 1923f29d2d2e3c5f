-- Stand-in for SQL Server: procedure sp_BrisiGSostav, an article's norm in a group of units
-- (a-gsostav: an edit deletes it before the rows are written again).
DELETE FROM GSostav WHERE Sif_GrOrg = @Sif_GrOrg AND Sifra_Art = @Sifra_Art;
