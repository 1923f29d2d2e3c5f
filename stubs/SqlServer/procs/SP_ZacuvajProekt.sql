-- Stand-in for SQL Server: procedure SP_ZacuvajProekt, a new project (a-proekt).
INSERT INTO Proekt (Broj_Proekt, ImeProekt, Sifra_Kup, ImeKontakt, Datum_Otv, Datum_Ocek_Zatv, OpisPredmet, Datum_Zavrseno, Zatvoreno, Sifra_Kup2)
VALUES (rtrim(@Broj_Proekt), @ImeProekt, @Sifra_Kup, @ImeKontakt, @Datum_Otv, @Datum_Ocek_Zatv, @OpisPredmet, @Datum_ZAvrseno, @Zatvoreno, @Sifra_Kup2);
