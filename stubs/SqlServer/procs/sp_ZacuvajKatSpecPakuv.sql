-- Stand-in for SQL Server: procedure sp_ZacuvajKatSpecPakuv, one packaging component of an article.
INSERT INTO KatSpecPakuv (Sifra_Art, Opis_Komp, Tezina, Sifra_TipMat, Vid_Pakuv, Datum)
VALUES (@Sifra_art, @Opis_Komp, @Tezina, @Sifra_TipMat, @Vid_Pakuv, @Datum);
