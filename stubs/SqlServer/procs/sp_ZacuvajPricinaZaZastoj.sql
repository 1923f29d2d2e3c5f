-- Stand-in for SQL Server: procedure sp_ZacuvajPricinaZaZastoj, a new downtime reason (a-pricini-zastoj, BazaPriciniZaZastoj; table PriciniZaZastoj).
INSERT INTO PriciniZaZastoj (Sifra_PZ, ImePZ) VALUES (@Sifra_PZ, @ImePZ);
