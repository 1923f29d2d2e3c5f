-- Stand-in for SQL Server: procedure SP_IzmeniPocNabCeni, a unit's article's opening purchase price
-- changed (BazaPocNabCeni, a-pocnabceni).
UPDATE PocNabCeni SET NabCena = @NabCena, Datum_Dok = @Datum_Dok WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Art = @Sifra_Art;
