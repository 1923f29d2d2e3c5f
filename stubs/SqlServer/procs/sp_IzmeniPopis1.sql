-- Stand-in for SQL Server: procedure sp_IzmeniPopis1 @IDPopis: a count sheet was saved, so the
-- count's header is marked changed.
UPDATE Popis SET Izmenet = 'D' WHERE IDPopis = @IDPopis;
