-- Stand-in for SQL Server: procedure sp_PodigniVirmani, one stored payment order by its VirID
-- (PodgVirman.ZemiVirmId reopens it on the screen's first tab).
SELECT * FROM Virmani WHERE VirID = @VirID;
