-- Stand-in for SQL Server: procedure rk_Polni_ArkaKat @Sifra_Art (BazaArtikl, a-katart with Konfig
-- odmavoarkakat D, after an article is saved): the article goes into the registers' catalogue
-- (ArkaKat, one row an article, replaced) with its name, unit, tariff, price and barcode from KatArt.
INSERT OR REPLACE INTO ArkaKat (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Cena, Nom, Datum)
SELECT Sifra_Art, ImeArt, EdMera, Sifra_Tar, Cena, Nom, datetime('now', 'localtime') FROM KatArt WHERE Sifra_Art = @Sifra_Art;
