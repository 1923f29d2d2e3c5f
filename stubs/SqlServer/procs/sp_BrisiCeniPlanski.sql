-- Stand-in for SQL Server: procedure sp_BrisiCeniPlanski, a group's planned price list of a date
-- (before a change writes it again, and on delete).
DELETE FROM CeniPlanski WHERE Sif_GrOrg = @Sif_GrOrg AND date(Vazi_Od) = date(@Vazi_Od);
