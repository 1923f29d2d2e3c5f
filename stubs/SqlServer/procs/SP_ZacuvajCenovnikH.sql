-- Stand-in for SQL Server: procedure SP_ZacuvajCenovnikH, a changed price of a client's price list
-- kept with its old values (MaskCenovnik.DodadiVoIstorija).
INSERT INTO CenovnikH (Sifra_Kup, Sifra_Art, Cena, StaraCena, SpeCena, StaraSpeCena, Popust, StarPopust,
    SpePopust, StarSpePopust, PocDatum, KrajDatum, KojCenovnik, Aktiven, SImeVal, StarSImeVal, PopustGot,
    StarPopustGot, DanCeni, StarDanCeni, Datum, Korisnik)
VALUES (@Sifra_Kup, @Sifra_art, @Cena, @StaraCena, @SpeCena, @StaraSpeCena, @Popust, @StarPopust,
    @SpePopust, @StarSpePopust, @PocDatum, @KrajDatum, @KojCenovnik, @Aktiven, @SImeVal, @StarSImeVal, @PopustGot,
    @StarPopustGot, @DanCeni, @StarDanCeni, datetime('now', 'localtime'), @suser_sname);
