-- Stand-in for SQL Server: procedure SP_PodigniPodelArtKomUsl (the orders' screens with Konfig
-- Komerc_Usl_Tip PODELART_KANAL, BzPodelArtKomUsl.ProcitajKomercUsl: Masknar, MaskNarBO): every commercial
-- term of PodelArtKomUsl (channel, client or its division, article or its division, default and highest
-- discount, price).
SELECT Sifra_Kanal, Sifra_Kup, PodelKupKomerc, Sifra_Art, PodelArtKomerc, UcesDef, UcesMax, Cena
FROM PodelArtKomUsl ORDER BY Sifra_Kanal, PodelArtKomerc, Sifra_Art, Sifra_Kup;
