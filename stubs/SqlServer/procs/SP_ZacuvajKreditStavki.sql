-- Stand-in for SQL Server: procedure SP_ZacuvajKreditStavki: one article bought on a loan (a-kredit).
INSERT INTO KreditStavki (Sifra_oe, Broj_kredit, Rbr_KredArt, Sifra_Art, Kolic, DokCena, POsnPren)
VALUES (CAST(@Sifra_oe AS INTEGER), CAST(@Broj_kredit AS INTEGER), @Rbr_KredArt, @Sifra_Art, @Kolic, @DokCena, @POsnPren);
