-- Stand-in for SQL Server: procedure sp_ZacuvajPodOperac, a new sub-operation of an operation
-- (a-podoperac, BazaPodOperac).
INSERT INTO PodOperac (Sif_Oper, Sif_PodOper, ImePodOper) VALUES (@Sif_Oper, @Sif_PodOper, @ImePodOper);
