-- Stand-in for SQL Server: procedure sp_PodigniOperacija (no parameters), the header read of the
-- privilege screen (BazaPriv): one row, the number of known operations, so that a role is
-- always loaded as existing and its rights are read and replaced on saving.
SELECT COUNT(*) AS BrojOperacii FROM Operacii;
