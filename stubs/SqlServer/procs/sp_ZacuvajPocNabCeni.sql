-- Stand-in for SQL Server: procedure sp_ZacuvajPocNabCeni, a new opening purchase price of a unit's
-- article (BazaPocNabCeni, a-pocnabceni).
INSERT INTO PocNabCeni (Sifra_Oe, Sifra_Art, NabCena, Datum_Dok) VALUES (@Sifra_Oe, @Sifra_Art, @NabCena, @Datum_Dok);
