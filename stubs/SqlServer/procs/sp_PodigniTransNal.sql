-- Stand-in for SQL Server: procedure sp_PodigniTransNal @Sifra_OE, @Broj_Trans (BazaTransNal.Smesti):
-- the stored transport order.
SELECT * FROM TransNal WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Broj_Trans = CAST(@Broj_Trans AS INTEGER);
