-- Stand-in for SQL Server: procedure SP_ZacuvajProizvTrosFix, one cost article of semi-fixed cost
-- scheme @Proiz_Sema (a-semi_fix, BazaSemiFix.DodatnoNov).
INSERT INTO ProizvTrosFix (Proiz_Sema, Sifra_Art, Cena, PoVodeckiArtikal) VALUES (@Proiz_Sema, @Sifra_art, @Cena, @PoVodeckiArtikal);
