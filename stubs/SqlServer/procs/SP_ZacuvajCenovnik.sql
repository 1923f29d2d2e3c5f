-- Stand-in for SQL Server: procedure SP_ZacuvajCenovnik, one article of a client's price list
-- (BazaCenovnik.CistoDodatnoNov; an edit first clears the list with sp_BrisiCenovnik).
INSERT OR REPLACE INTO Cenovnik (Sifra_Kup, Sifra_Art, Cena, SpeCena, Popust, SpePopust, PocDatum, KrajDatum,
    KojCenovnik, Aktiven, SImeVal, PopustGot, DanCeni)
VALUES (@Sifra_Kup, @Sifra_art, @Cena, @SpeCena, @Popust, @SpePopust, @PocDatum, @KrajDatum,
    @KojCenovnik, @Aktiven, @SImeVal, @PopustGot, @DanCeni);
