-- Stand-in for SQL Server: procedure SP_ZacuvajDnevnik: a new event of the journal (a-vnes_dnev), its text also as the lookup's name; DodadenOd the login.
INSERT INTO Dnevnik (IdDnevnik, OpisAkt, Sifra_Kup, Datum_Akt, Datum_SlAkt, Tip_Akt, Tip_SlAkt, Opis_Akt, Opis_SlAkt, DodadenOd)
VALUES (CAST(@IdDnevnik AS INTEGER), substr(@Opis_Akt, 1, 100), @Sifra_Kup, @Datum_Akt, @Datum_SlAkt, @Tip_Akt, @Tip_SlAkt, @Opis_Akt, @Opis_SlAkt, @suser_sname);
