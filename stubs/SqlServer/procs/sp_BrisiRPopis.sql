-- Stand-in for SQL Server: procedure sp_BrisiRPopis @IDPopis: drops a count's processed lines.
DELETE FROM RPopis WHERE IDPopis = @IDPopis;
