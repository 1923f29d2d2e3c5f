-- Stand-in for SQL Server: procedure sp_EdnaPodelArtKomUslKup (an order's items with Konfig Komerc_Usl_Tip,
-- MaskNarStavki: whether the order's client has terms of its own, BzPodelArtKomUsl.ZemiStrEdenPoKup): the
-- commercial term of channel @Sifra_Kanal for client @Sifra_Kup (PodelArtKomUsl).
SELECT Sifra_Kanal, Sifra_Kup, PodelKupKomerc, Sifra_Art, PodelArtKomerc, UcesDef, UcesMax, Cena
FROM PodelArtKomUsl WHERE Sifra_Kanal = @Sifra_Kanal AND Sifra_Kup = @Sifra_Kup LIMIT 1;
