-- Stand-in for SQL Server: procedure SP_IzmeniPopis2 @IDPopis, @DatZal (a-rpopis): the count is
-- processed: its sheets and the processed count agree again, against the stock of @DatZal.
UPDATE Popis SET Izmenet = 'N', DatZal = @DatZal WHERE IDPopis = @IDPopis;
