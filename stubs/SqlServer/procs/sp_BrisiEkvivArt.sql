-- Stand-in for SQL Server: procedure sp_BrisiEkvivArt (BazaEkvivArt.DodBrs): the articles of the group
-- of equivalents @IdEkviv, removed before the group is saved again or deleted. (Its header call
-- SP_BrisiEkvivArt comes without parameters and removes nothing.)
DELETE FROM EkvivArt WHERE IdEkviv = @IdEkviv;
