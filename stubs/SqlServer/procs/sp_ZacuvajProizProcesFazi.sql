-- Stand-in for SQL Server: procedure sp_ZacuvajProizProcesFazi, one phase of a process
-- (a-proizprocesfazi, BazaProizProcesFazi; a save first deletes the process's phases).
INSERT INTO ProizProcesFazi (Sifra_PProces, RbrFaza, Sifra_PFaza, DodOpisFaza, Sifra_Faza_Kalo1, ImeKalo1,
    Sifra_Faza_Kalo2, ImeKalo2, Sifra_PFaza_Priem, Sifra_PFaza_Treb)
VALUES (@Sifra_PProces, @RbrFaza, @Sifra_PFaza, @DodOpisFaza, @Sifra_Faza_Kalo1, @ImeKalo1,
    @Sifra_Faza_Kalo2, @ImeKalo2, @Sifra_PFaza_Priem, @Sifra_PFaza_Treb);
