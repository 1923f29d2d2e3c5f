-- Stand-in for SQL Server: procedure sp_DaliPecatimeCustom (no parameters). BrStavki, the
-- number of custom paper sizes; above 0 turns custom paper on.
SELECT COUNT(*) AS BrStavki FROM CustomPaper;
