-- Stand-in for SQL Server: procedure sp_ZacuvajTransNalStav @Sifra_OE, @Broj_Trans, @DokrID, @Opis:
-- one document carried by the order. Returns 0.
INSERT INTO TransNalStav (Sifra_OE, Broj_Trans, DokrID, Opis) VALUES (CAST(@Sifra_OE AS INTEGER), CAST(@Broj_Trans AS INTEGER), @DokrID, @Opis);
