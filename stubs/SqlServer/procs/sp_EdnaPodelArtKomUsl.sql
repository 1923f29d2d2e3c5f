-- Stand-in for SQL Server: procedure sp_EdnaPodelArtKomUsl (an order's items with Konfig Komerc_Usl_Tip,
-- MaskNarStavki: the discount of the articles' division, BzPodelArtKomUsl.ZemiStrEdenPoPodelArt): the
-- commercial term of channel @Sifra_Kanal for the articles' division @PodelArtKomerc (PodelArtKomUsl).
SELECT Sifra_Kanal, Sifra_Kup, PodelKupKomerc, Sifra_Art, PodelArtKomerc, UcesDef, UcesMax, Cena
FROM PodelArtKomUsl WHERE Sifra_Kanal = @Sifra_Kanal AND PodelArtKomerc = @PodelArtKomerc
ORDER BY Sifra_Art IS NOT NULL, Sifra_Kup IS NOT NULL LIMIT 1;
