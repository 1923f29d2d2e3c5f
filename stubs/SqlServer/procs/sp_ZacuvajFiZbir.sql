-- Stand-in for SQL Server: procedure sp_ZacuvajFiZbir (a-fitab): a row a sum row of a financial table adds
-- (or takes) with its sign.
INSERT INTO FiZbir (FiID, RbrFi, OdRbrFi, Znak) VALUES (@FiId, @RbrFi, @OdRbrFi, @Znak);
