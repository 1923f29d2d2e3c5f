-- Stand-in for SQL Server: procedure SP_Zacuvajbbbbb @Sifra_OE, @Sifra_dok, @Broj_dok (BazaBrDok's
-- save of a new counter): the last number of a unit's documents of a type.
INSERT OR REPLACE INTO BrDok (Sifra_OE, Sifra_Dok, Broj_Dok) VALUES (CAST(@Sifra_OE AS INTEGER), CAST(@Sifra_dok AS INTEGER), CAST(@Broj_dok AS INTEGER));
