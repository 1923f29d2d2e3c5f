-- Stand-in for SQL Server: procedure sp_BrisiPocNabCeni, a unit's article's opening purchase price
-- deleted (BazaPocNabCeni, a-pocnabceni).
DELETE FROM PocNabCeni WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Art = @Sifra_Art;
