-- Stand-in for SQL Server: procedure sp_NajdiKolicRabatSoPodelArt @Paketi, @Sifra_Podelba, @Sifra_Tip,
-- @KolRabat OUTPUT (UnvRabat; the item rows of a-matdok and the orders when the unit gives
-- quantity discounts, OrgEd Rabati3 3 and KolicUslRabat A): the discount of the quantity range
-- (Usl_KolRab_Fra) that @Paketi falls in, for the article or subgroup @Sifra_Podelba and client
-- type @Sifra_Tip; a row for that code or type wins over one for all; 0 when no range holds it.
SELECT COALESCE((SELECT Rabat FROM Usl_KolRab_Fra
                 WHERE @Paketi BETWEEN Od_Kolic AND Do_Kolic
                   AND (COALESCE(Sifra_Podelba, '') = '' OR Sifra_Podelba = @Sifra_Podelba)
                   AND (COALESCE(Sifra_Tip, '') = '' OR Sifra_Tip = @Sifra_Tip)
                 ORDER BY COALESCE(Sifra_Podelba, '') = '', COALESCE(Sifra_Tip, '') = ''
                 LIMIT 1), 0) AS KolRabat;
