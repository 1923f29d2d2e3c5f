-- Stand-in for SQL Server: procedure sp_PodigniPriciniZaZastoj, one downtime reason (a-pricini-zastoj, BazaPriciniZaZastoj) by its code (PriciniZaZastoj).
SELECT * FROM PriciniZaZastoj WHERE (@Sifra_PZ IS NULL OR Sifra_PZ = @Sifra_PZ);
