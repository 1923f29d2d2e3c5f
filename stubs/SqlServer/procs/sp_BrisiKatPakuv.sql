-- Stand-in for SQL Server: procedure sp_BrisiKatPakuv @Sifra_Art, @Sifra_KatPak (BazaKatPakuv.ParamBrisi,
-- a-katpakuv): the article's packing of that type removed.
DELETE FROM KatPakuv WHERE Sifra_Art = @Sifra_Art AND Sifra_KatPak = @Sifra_KatPak;
