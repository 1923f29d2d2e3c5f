-- Stand-in for SQL Server: procedure sp_BrisiRabPoOperReal, a realisation document deleted
-- (a-rab-oper-real2; its rows go in sp_BrisiRabPoOperStavReal).
DELETE FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE AND Broj_Dok = @Broj_Dok;
