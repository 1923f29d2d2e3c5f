-- Stand-in for SQL Server: procedure sp_ZacuvajZastoi, one downtime row (BazaZastoi.CistoDodatnoNov,
-- after sp_BrisiZastoj cleared the day's rows of the same key).
INSERT INTO Zastoi (Sifra_OE, Datum_Vreme, Sifra_Smena, Sifra_Rab, Br_RabNal, Sifra_Mas, Sifra_Op, Sifra_PZ, Sifra_Linija, Casovi, Komentar)
VALUES (@Sifra_OE, @Datum_Vreme, @Sifra_Smena, @Sifra_Rab, @Br_RabNal, @Sifra_Mas, @Sifra_Op, @Sifra_PZ, @Sifra_Linija, @Casovi, @Komentar);
