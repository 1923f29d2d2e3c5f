-- Stand-in for SQL Server: procedure sp_IzmeniLinii, a stored production line (a-sifr-linii, BazaLinii) changed (Linii).
UPDATE Linii SET ImeLinija = @ImeLinija WHERE Sifra_Linija = @Sifra_Linija;
