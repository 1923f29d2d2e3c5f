-- Stand-in for SQL Server: procedure SP_IzmeniTipKatPakuv, a changed packing type (a-tippakuv).
UPDATE TipKatPakuv SET ImeKatPak = @ImeKatPak, Sifra_Pak = @Sifra_Pak WHERE Sifra_KatPak = @Sifra_KatPak;
