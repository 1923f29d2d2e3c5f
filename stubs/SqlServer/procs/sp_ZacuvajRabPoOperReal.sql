-- Stand-in for SQL Server: procedure sp_ZacuvajRabPoOperReal, a new document of realised work per
-- operation (a-rab-oper-real2) under the typed number, or the unit's next one when none is typed;
-- @Broj_Dok (input/output) gives the number back.
INSERT INTO RabPoOperReal (Sifra_OE, Broj_Dok, Broj_Plan, Datum_Real, StatusDok, Delov_God)
SELECT @Sifra_OE, CASE WHEN COALESCE(@Broj_Dok, 0) > 0 THEN @Broj_Dok ELSE COALESCE(MAX(Broj_Dok), 0) + 1 END, @Broj_Plan,
    date(@Datum_Real) || ' 00:00:00', @StatusDok, @Delov_God
FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE;
SELECT CASE WHEN COALESCE(@Broj_Dok, 0) > 0 THEN @Broj_Dok ELSE MAX(Broj_Dok) END AS Broj_Dok FROM RabPoOperReal WHERE Sifra_OE = @Sifra_OE;
