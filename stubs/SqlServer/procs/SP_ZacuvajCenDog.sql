-- Stand-in for SQL Server: procedure SP_ZacuvajCenDog, a new contract price list's header
-- (BazaCenovnikDog; its articles follow with SP_ZacuvajCenDogSta).
INSERT INTO CenDog (Sifra_Kup, TipKup, DogBr, Tip_Cenovnik, PocDatum, KrajDatum, Rok_Dosp, Prioritet, Aktiven,
    NaslovDok, OpisDog, Sifra_Pat, IznosDog)
VALUES (@Sifra_Kup, @TipKup, @DogBr, @Tip_Cenovnik, @PocDatum, @KrajDatum, @Rok_Dosp, @Prioritet, @Aktiven,
    @NaslovDok, @OpisDog, @Sifra_Pat, @IznosDog);
