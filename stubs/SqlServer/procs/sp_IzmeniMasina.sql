-- Stand-in for SQL Server: procedure sp_IzmeniMasina, a stored machine (a-sifr-mas, BazaMasini) changed (Masini).
UPDATE Masini SET ImeMas = @ImeMas, Linija = @Linija, Sifra_Oe = @Sifra_Oe, Sifra_MasVid = @Sifra_MasVid, Inv_Broj = @Inv_Broj WHERE Sifra_Mas = @Sifra_Mas;
