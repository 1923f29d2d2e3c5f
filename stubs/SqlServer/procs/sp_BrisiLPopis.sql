-- Stand-in for SQL Server: procedure sp_BrisiLPopis @IDPopis, @Broj, removes the lines of a count sheet.
DELETE FROM LPopis WHERE IDPopis = @IDPopis AND Broj = @Broj;
