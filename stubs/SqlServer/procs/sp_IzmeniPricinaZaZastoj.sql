-- Stand-in for SQL Server: procedure sp_IzmeniPricinaZaZastoj, a stored downtime reason (a-pricini-zastoj, BazaPriciniZaZastoj) changed (PriciniZaZastoj).
UPDATE PriciniZaZastoj SET ImePZ = @ImePZ WHERE Sifra_PZ = @Sifra_PZ;
