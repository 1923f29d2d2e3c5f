-- Stand-in for SQL Server: procedure sp_IzmeniMarkPodOperac, a sub-operation renamed (a-podoperac,
-- BazaPodOperac).
UPDATE PodOperac SET ImePodOper = @ImePodOper WHERE Sif_Oper = @Sif_Oper AND Sif_PodOper = @Sif_PodOper;
