-- Stand-in for SQL Server: procedure SP_IzmeniGrAnalPlan, a group of accounts changed (a-grupikonta).
UPDATE GrAnalPlan SET Ime_GrAnalPlan = @Ime_GrAnalPlan, Subtotal1 = @Subtotal1, Subtotal2 = @Subtotal2 WHERE Sif_GrAnalPlan = @Sif_GrAnalPlan;
