-- Stand-in for SQL Server: procedure sp_BrisiWhmLokacija, deletes a location.
DELETE FROM WhmLokacija WHERE Sifra_Oe = @Sifra_Oe AND Lokac_ID = @Lokac_ID;
