-- Stand-in for SQL Server: procedure SP_IzmeniBrDok @Sifra_OE, @Sifra_dok, @Broj_dok: sets the
-- last number of a unit's documents of a type (BazaBrDok).
UPDATE BrDok SET Broj_Dok = CAST(@Broj_dok AS INTEGER) WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_dok AS INTEGER);
