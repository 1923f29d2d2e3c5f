-- Stand-in for SQL Server: procedure sp_PodigniRabPoOperReal, a document of realised work per
-- operation by unit and number (a-rab-oper-real2); no row when it is not stored.
SELECT Sifra_OE, Broj_Dok, Broj_Plan, Datum_Real, StatusDok, Delov_God FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE AND Broj_Dok = @Broj_Dok;
