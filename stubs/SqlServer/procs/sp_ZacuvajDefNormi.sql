-- Stand-in for SQL Server: procedure sp_ZacuvajDefNormi, one article's norm on a machine and operation
-- (BazaDefNormi.DodatnoNov, after sp_BrisiDefNormi cleared the old ones).
INSERT INTO DefNormi (Sifra_Mas, Sifra_Op, Sifra_Art, Brivalin) VALUES (@Sifra_Mas, @Sifra_Op, @Sifra_Art, @Brivalin);
