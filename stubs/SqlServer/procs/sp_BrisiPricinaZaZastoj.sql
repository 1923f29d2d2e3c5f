-- Stand-in for SQL Server: procedure sp_BrisiPricinaZaZastoj, deletes a downtime reason (a-pricini-zastoj, BazaPriciniZaZastoj; table PriciniZaZastoj).
DELETE FROM PriciniZaZastoj WHERE Sifra_PZ = @Sifra_PZ;
