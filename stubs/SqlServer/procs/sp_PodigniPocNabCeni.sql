-- Stand-in for SQL Server: procedure sp_PodigniPocNabCeni, one unit's opening purchase price of an
-- article (BazaPocNabCeni.Smesti, a-pocnabceni).
SELECT Sifra_Oe, Sifra_Art, NabCena, Datum_Dok FROM PocNabCeni WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Art = @Sifra_Art;
