-- Stand-in for SQL Server: procedure sp_PodigniPodOperac, a sub-operation by its operation and
-- number (a-podoperac, BazaPodOperac); no row when it is not stored.
SELECT Sif_Oper, Sif_PodOper, ImePodOper FROM PodOperac WHERE (@Sif_Oper IS NULL OR Sif_Oper = @Sif_Oper) AND (@Sif_PodOper IS NULL OR Sif_PodOper = @Sif_PodOper);
