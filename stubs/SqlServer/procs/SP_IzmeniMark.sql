-- Stand-in for SQL Server: procedure SP_IzmeniMark (BazaMarketi, a-mark): a changed market.
UPDATE Marketi SET ImeMark = @ImeMark, ID_Server = @ID_Server, Ime_Baza = @Ime_Baza, Br_Vraboteni = @Br_Vraboteni, Metri_Kvadr = @Metri_Kvadr WHERE Sifra_Mark = @Sifra_Mark;
