-- Stand-in for SQL Server: procedure sp_ZacuvajPlanPer @Sifra_Kup, @Sifra_Obj, @Sifra_Art, @Den1 ... @Den10
-- (BazaPlanPer.DodatnoNov): one article of a buyer's standing weekly order.
INSERT INTO PlanPer (Sifra_Kup, Sifra_Obj, Sifra_Art, Den1, Den2, Den3, Den4, Den5, Den6, Den7, Den8, Den9, Den10)
VALUES (@Sifra_Kup, CAST(@Sifra_Obj AS INTEGER), @Sifra_Art, @Den1, @Den2, @Den3, @Den4, @Den5, @Den6, @Den7, IFNULL(@Den8, 0), IFNULL(@Den9, 0), IFNULL(@Den10, 0));
