-- Stand-in for SQL Server: procedure SP_ZacuvajMark (BazaMarketi, a-mark): a new market.
INSERT INTO Marketi (Sifra_Mark, ImeMark, ID_Server, Ime_Baza, Br_Vraboteni, Metri_Kvadr) VALUES (@Sifra_Mark, @ImeMark, @ID_Server, @Ime_Baza, @Br_Vraboteni, @Metri_Kvadr);
