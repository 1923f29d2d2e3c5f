-- Stand-in for SQL Server: procedure sp_BrisiAvtKont @Sif_GrOrg, @Sif_GrDok, @Sif_GrOrg_Prima: the
-- automatic accounting rules of a group of units and document group (and receiving group, NULL for
-- none) go, before a change writes them again (SP_ZacuvajAvtKont) and on delete (a-avtkont,
-- BazaAvtKont).
DELETE FROM AvtKont WHERE Sif_GrOrg = @Sif_GrOrg AND Sif_GrDok = @Sif_GrDok
  AND IFNULL(Sif_GrOrg_Prima, '') = IFNULL(@Sif_GrOrg_Prima, '');
