-- Stand-in for SQL Server: procedure sp_IzmeniRabPoOperReal, a realisation document's header changed
-- (a-rab-oper-real2).
UPDATE RabPoOperReal SET Broj_Plan = @Broj_Plan, Datum_Real = date(@Datum_Real) || ' 00:00:00', StatusDok = @StatusDok, Delov_God = @Delov_God
WHERE Sifra_OE = @Sifra_OE AND Broj_Dok = @Broj_Dok;
