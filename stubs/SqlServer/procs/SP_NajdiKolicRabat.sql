-- Stand-in for SQL Server: procedure SP_NajdiKolicRabat @Paketi, @Sifra_Podelba, @KolRabat OUTPUT
-- (UnvRabat.ZemiKolicRabat; the quantity discounts of a-matdok's and the orders' items): the
-- discount of the quantity range (Usl_KolRab_Fra) that @Paketi falls in, for the subgroup
-- @Sifra_Podelba when given (a row for it wins over one for all); 0 when no range holds it.
SELECT COALESCE((SELECT Rabat FROM Usl_KolRab_Fra
                 WHERE @Paketi BETWEEN Od_Kolic AND Do_Kolic
                   AND (COALESCE(Sifra_Podelba, '') = '' OR Sifra_Podelba = @Sifra_Podelba)
                 ORDER BY COALESCE(Sifra_Podelba, '') = ''
                 LIMIT 1), 0) AS KolRabat;
