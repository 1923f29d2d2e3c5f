-- Stand-in for SQL Server: procedure SP_ZacuvajKompenz, a new compensation header (BazaKomp.ParamOpst).
-- A number already taken gets the next free one, unless @Maxobidi = 1. Answers @Broj_komp.
INSERT INTO Kompenz (Broj_Komp, Opis, Sifra_Kup, Datum_Komp, Datum_Do, KtoKup, KtoDob)
SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM Kompenz WHERE Broj_Komp = @Broj_komp) THEN @Broj_komp
            WHEN @Maxobidi = 1 THEN @Broj_komp
            ELSE (SELECT MAX(Broj_Komp) + 1 FROM Kompenz) END,
       @Opis, @Sifra_Kup, @Datum_Komp, @Datum_Do, @KtoKup, @KtoDob;
SELECT Broj_Komp AS Broj_komp FROM Kompenz WHERE rowid = last_insert_rowid();
