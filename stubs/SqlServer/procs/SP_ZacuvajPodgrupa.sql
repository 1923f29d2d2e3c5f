-- Stand-in for SQL Server: procedure SP_ZacuvajPodgrupa (BazaPodgrupi.ParamOpst): a new subgroup
-- with every value it is sent.
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Ime_Podg2, Sifra_Gr, Period_Nar, Period_Sigurno, Marza_Mal,
    Marza_Gol, Planska_Cena, Sifra_PodgrWeb, Grupa_Marza, Proc_MinZal, Proc_MaxZal)
VALUES (@Sifra_Podg, @Ime_Podg, @Ime_Podg2, @Sifra_Gr, @Period_Nar, @Period_Sigurno, @Marza_Mal,
    @Marza_Gol, @Planska_Cena, @Sifra_PodgrWeb, @Grupa_Marza, @Proc_MinZal, @Proc_MaxZal);
