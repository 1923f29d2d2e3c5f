-- Stand-in for SQL Server: procedure sp_ZacuvajAsortiman (a-asortiman): a new assortment.
INSERT INTO Asortiman (Sifra_Asort, Ime_Asort) VALUES (CAST(@Sifra_Asort AS INTEGER), @Ime_Asort);
