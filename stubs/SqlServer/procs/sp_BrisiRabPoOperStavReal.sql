-- Stand-in for SQL Server: procedure sp_BrisiRabPoOperStavReal, a realisation document's rows deleted
-- (a-rab-oper-real2: before they are written again, or with the document).
DELETE FROM RabPoOperStavReal WHERE Sifra_OE = @Sifra_OE AND Broj_Dok = @Broj_Dok;
