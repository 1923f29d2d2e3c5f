-- Stand-in for SQL Server: procedure sp_BrisiVirmani, drops a reopened payment order (IzvVirmani.PP
-- with the screen's Delete box checked).
DELETE FROM Virmani WHERE VirID = @VirID;
