-- Stand-in for SQL Server: procedure SP_ZacuvajTipKatPakuv, a new packing type (a-tippakuv).
INSERT INTO TipKatPakuv (Sifra_KatPak, ImeKatPak, Sifra_Pak) VALUES (@Sifra_KatPak, @ImeKatPak, @Sifra_Pak);
