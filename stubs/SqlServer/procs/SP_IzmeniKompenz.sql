-- Stand-in for SQL Server: procedure SP_IzmeniKompenz, the changed header of a stored compensation.
UPDATE Kompenz SET Opis = @Opis, Sifra_Kup = @Sifra_Kup, Datum_Komp = @Datum_Komp, Datum_Do = @Datum_Do,
    KtoKup = @KtoKup, KtoDob = @KtoDob
WHERE Broj_Komp = @Broj_komp;
