-- Stand-in for SQL Server: procedure SP_ZacuvajGrAnalPlan, a new group of accounts (a-grupikonta).
INSERT INTO GrAnalPlan (Sif_GrAnalPlan, Ime_GrAnalPlan, Subtotal1, Subtotal2) VALUES (@Sif_GrAnalPlan, @Ime_GrAnalPlan, @Subtotal1, @Subtotal2);
