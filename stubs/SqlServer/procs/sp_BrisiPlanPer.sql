-- Stand-in for SQL Server: procedure sp_BrisiPlanPer @Sifra_Kup, @Sifra_Obj (BazaPlanPer): deletes the
-- buyer's (outlet's) standing weekly order; a save writes it again.
DELETE FROM PlanPer WHERE Sifra_Kup = @Sifra_Kup AND IFNULL(Sifra_Obj, 0) = IFNULL(CAST(@Sifra_Obj AS INTEGER), 0);
