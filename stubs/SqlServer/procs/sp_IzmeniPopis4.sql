-- Stand-in for SQL Server: procedure sp_IzmeniPopis4 @IDPopis (a-opopis): the closed count is open
-- again; its shortage and surplus documents the screen has deleted.
UPDATE Popis SET Zatvoren = 'N', Broj_dok_k = 0, Broj_dok_v = 0 WHERE IDPopis = @IDPopis;
