-- Stand-in for SQL Server: procedure SP_ZacuvajKatPakuv @Sifra_Art, @Sifra_KatPak, @ImeKatPak,
-- @Sodrzi_Kolic, @Sifra_KatPak_Pomalo, @Nom_Pakuv, @Nom_Pomalo (BazaKatPakuv.ParamNov, a-katpakuv):
-- a new packing of the article (table KatPakuv).
INSERT INTO KatPakuv (Sifra_Art, Sifra_KatPak, ImeKatPak, Sodrzi_Kolic, Sifra_KatPak_Pomalo, Nom_Pakuv, Nom_Pomalo)
VALUES (@Sifra_Art, @Sifra_KatPak, @ImeKatPak, @Sodrzi_Kolic, @Sifra_KatPak_Pomalo, @Nom_Pakuv, @Nom_Pomalo);
