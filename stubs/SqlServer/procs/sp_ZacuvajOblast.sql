-- Stand-in for SQL Server: procedure sp_ZacuvajOblast (a-oblast): a new area, under an assortment or none.
INSERT INTO Oblast (Sifra_Oblast, Ime_Oblast, Sifra_Asort) VALUES (CAST(@Sifra_Oblast AS INTEGER), @Ime_Oblast, CAST(@Sifra_Asort AS INTEGER));
