-- Stand-in for SQL Server: procedure SP_IzmeniDnevnik: a changed event of the journal (a-vnes_dnev).
UPDATE Dnevnik SET OpisAkt = substr(@Opis_Akt, 1, 100), Sifra_Kup = @Sifra_Kup, Datum_Akt = @Datum_Akt, Datum_SlAkt = @Datum_SlAkt,
    Tip_Akt = @Tip_Akt, Tip_SlAkt = @Tip_SlAkt, Opis_Akt = @Opis_Akt, Opis_SlAkt = @Opis_SlAkt
WHERE IdDnevnik = CAST(@IdDnevnik AS INTEGER);
