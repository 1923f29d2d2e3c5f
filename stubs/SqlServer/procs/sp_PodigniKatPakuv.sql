-- Stand-in for SQL Server: procedure sp_PodigniKatPakuv @Sifra_Art, @Sifra_KatPak (BazaKatPakuv.ParamPodigni,
-- a-katpakuv): the article's packing of that type, as SP_ZacuvajKatPakuv stores it.
SELECT Sifra_Art, Sifra_KatPak, ImeKatPak, Sodrzi_Kolic, Sifra_KatPak_Pomalo, Nom_Pakuv, Nom_Pomalo
FROM KatPakuv WHERE Sifra_Art = @Sifra_Art AND Sifra_KatPak = @Sifra_KatPak;
