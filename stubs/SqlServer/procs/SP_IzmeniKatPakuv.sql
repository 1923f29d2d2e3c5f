-- Stand-in for SQL Server: procedure SP_IzmeniKatPakuv @Sifra_Art, @Sifra_KatPak, @ImeKatPak,
-- @Sodrzi_Kolic, @Sifra_KatPak_Pomalo, @Nom_Pakuv, @Nom_Pomalo (BazaKatPakuv.ParamIzm, a-katpakuv):
-- the article's packing of that code changed (table KatPakuv, as SP_ZacuvajKatPakuv stores it).
UPDATE KatPakuv SET ImeKatPak = @ImeKatPak, Sodrzi_Kolic = @Sodrzi_Kolic, Sifra_KatPak_Pomalo = @Sifra_KatPak_Pomalo,
    Nom_Pakuv = @Nom_Pakuv, Nom_Pomalo = @Nom_Pomalo
WHERE Sifra_Art = @Sifra_Art AND Sifra_KatPak = @Sifra_KatPak;
