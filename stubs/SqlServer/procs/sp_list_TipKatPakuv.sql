-- Stand-in for SQL Server: procedure sp_list_TipKatPakuv (a-tippakuv, MaskTipKatPakuv's Pregled button,
-- IzvMatic.PregTipKatPakuv): the categories of packing (TipKatPakuv) with their kind of packing, by code.
SELECT Sifra_KatPak, ImeKatPak, Sifra_Pak FROM TipKatPakuv ORDER BY Sifra_KatPak;
