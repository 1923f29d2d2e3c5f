-- Stand-in for SQL Server: procedure SP_IzmeniCenDog, a changed contract price list's header.
UPDATE CenDog SET Tip_Cenovnik = @Tip_Cenovnik, PocDatum = @PocDatum, KrajDatum = @KrajDatum, Rok_Dosp = @Rok_Dosp,
    Prioritet = @Prioritet, Aktiven = @Aktiven, NaslovDok = @NaslovDok, OpisDog = @OpisDog, Sifra_Pat = @Sifra_Pat,
    IznosDog = @IznosDog
WHERE Sifra_Kup = @Sifra_Kup AND TipKup = @TipKup AND DogBr = @DogBr;
