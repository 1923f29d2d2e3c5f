-- Stand-in for SQL Server: procedure sp_BrisiTransNal @Sifra_OE, @Broj_Trans: the order and its documents.
DELETE FROM TransNalStav WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER);
DELETE FROM TransNal WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER);
