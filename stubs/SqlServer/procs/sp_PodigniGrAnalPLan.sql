-- Stand-in for SQL Server: procedure sp_PodigniGrAnalPLan, a group of accounts by its code (a-grupikonta, BazaGrAnalPlan).
SELECT Sif_GrAnalPlan, Ime_GrAnalPlan, Subtotal1, Subtotal2 FROM GrAnalPlan WHERE Sif_GrAnalPlan = @Sif_GrAnalPlan;
