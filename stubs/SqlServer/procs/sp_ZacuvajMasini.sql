-- Stand-in for SQL Server: procedure sp_ZacuvajMasini, a new machine (a-sifr-mas, BazaMasini; table Masini).
INSERT INTO Masini (Sifra_Mas, ImeMas, Linija, Sifra_Oe, Sifra_MasVid, Inv_Broj) VALUES (@Sifra_Mas, @ImeMas, @Linija, @Sifra_Oe, @Sifra_MasVid, @Inv_Broj);
