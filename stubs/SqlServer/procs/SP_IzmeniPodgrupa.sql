-- Stand-in for SQL Server: procedure SP_IzmeniPodgrupa: a changed subgroup (the values of
-- SP_ZacuvajPodgrupa).
UPDATE Podgrupi SET Ime_Podg = @Ime_Podg, Ime_Podg2 = @Ime_Podg2, Sifra_Gr = @Sifra_Gr, Period_Nar = @Period_Nar,
    Period_Sigurno = @Period_Sigurno, Marza_Mal = @Marza_Mal, Marza_Gol = @Marza_Gol, Planska_Cena = @Planska_Cena,
    Sifra_PodgrWeb = @Sifra_PodgrWeb, Grupa_Marza = @Grupa_Marza, Proc_MinZal = @Proc_MinZal, Proc_MaxZal = @Proc_MaxZal
WHERE Sifra_Podg = @Sifra_Podg;
