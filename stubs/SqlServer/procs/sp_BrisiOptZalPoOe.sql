-- Stand-in for SQL Server: procedure sp_BrisiOptZalPoOe @Sifra_Art (BazaOptZalOe): deletes the
-- article's stock levels in every unit.
DELETE FROM OptZalPoOe WHERE Sifra_Art = @Sifra_Art;
