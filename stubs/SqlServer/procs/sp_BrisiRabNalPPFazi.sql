-- Stand-in for SQL Server: procedure sp_BrisiRabNalPPFazi, a work order's phase entry deleted
-- (a-rabnal-pp-fazi).
DELETE FROM RabNalPPFazi WHERE RabNalID = @RabNalID AND Sifra_Oe = @Sifra_Oe AND Sifra_PProces = @Sifra_PProces AND Sifra_PFaza = @Sifra_PFaza;
