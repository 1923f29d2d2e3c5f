-- Stand-in for SQL Server: procedure sp_DajSledenRabPoOperReal @sifra_Oe, the unit's highest number of
-- realised work per operation (a-rab-oper-real2; the screen proposes the next one).
SELECT MAX(Broj_Dok) AS Broj_Dok FROM RabPoOperReal WHERE Sifra_OE = @sifra_Oe;
