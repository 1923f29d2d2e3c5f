-- Stand-in for SQL Server: procedure sp_vm_set_realiziran @NarID1, @Realiziran, @Moze OUTPUT,
-- @OpisGrs OUTPUT (UnvDokNarVrski.SetStatusNarRealiz; the order review's row action "Realiziraj
-- narackata", IzvPreglSMR): the order's realised state becomes the letter typed (Naracki.Realiziran);
-- @Moze 'D', or 'N' with the reason when there is no such order.
UPDATE Naracki SET Realiziran = NULLIF(@Realiziran, ''),
                   Realiz_Na = CASE WHEN @Realiziran = 'D' THEN datetime('now', 'localtime') ELSE Realiz_Na END
WHERE NarID = CAST(@NarID1 AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 'D' ELSE 'N' END AS Moze,
       CASE WHEN changes() > 0 THEN '' ELSE 'Nema naracka ' || @NarID1 END AS OpisGrs;
