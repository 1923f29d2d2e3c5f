-- Stand-in for SQL Server: procedure SP_IzmeniProekt, a changed project (a-proekt).
UPDATE Proekt SET ImeProekt = @ImeProekt, Sifra_Kup = @Sifra_Kup, ImeKontakt = @ImeKontakt, Datum_Otv = @Datum_Otv,
    Datum_Ocek_Zatv = @Datum_Ocek_Zatv, OpisPredmet = @OpisPredmet, Datum_Zavrseno = @Datum_ZAvrseno, Zatvoreno = @Zatvoreno, Sifra_Kup2 = @Sifra_Kup2
WHERE Broj_Proekt = rtrim(@Broj_Proekt);
