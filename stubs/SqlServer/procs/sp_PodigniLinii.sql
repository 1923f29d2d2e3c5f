-- Stand-in for SQL Server: procedure sp_PodigniLinii, one production line (a-sifr-linii, BazaLinii) by its code (Linii).
SELECT * FROM Linii WHERE (@Sifra_Linija IS NULL OR Sifra_Linija = @Sifra_Linija);
