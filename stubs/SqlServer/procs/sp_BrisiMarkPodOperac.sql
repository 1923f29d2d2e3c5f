-- Stand-in for SQL Server: procedure sp_BrisiMarkPodOperac @Sif_Oper, @Sif_PodOper, a sub-operation
-- deleted (a-podoperac, BazaPodOperac).
DELETE FROM PodOperac WHERE Sif_Oper = @Sif_Oper AND Sif_PodOper = @Sif_PodOper;
