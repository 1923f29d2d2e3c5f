-- Stand-in for SQL Server: procedure sp_BrisiTransNalStav @Sifra_OE, @Broj_Trans: the order's documents
-- (written again after a change). Returns 0.
DELETE FROM TransNalStav WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER);
