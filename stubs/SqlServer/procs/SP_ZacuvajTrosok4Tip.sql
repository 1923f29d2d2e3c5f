-- Stand-in for SQL Server: procedure SP_ZacuvajTrosok4Tip (BazaTrosok4Tip, a-trosok4tip): a new fourth
-- kind of cost.
INSERT INTO Trosok4Tip (Sifra_4Tros, Ime4Tros) VALUES (@Sifra_4Tros, @Ime4Tros);
