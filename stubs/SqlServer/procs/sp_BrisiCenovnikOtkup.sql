-- Stand-in for SQL Server: procedure sp_BrisiCenovnikOtkup, the rows of one purchase price list
-- (a-cenovnikotkup: an edit deletes them before the current rows are written again).
DELETE FROM CenovnikOtkup WHERE Sifra_Art = @Sifra_Art AND Vazi_Od = date(@Vazi_Od);
