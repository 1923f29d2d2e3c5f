-- Stand-in for SQL Server: procedure SP_Dali_Ima_SifKupArt @Sifra_Kup, @Sifra_Art, @ImaArt OUTPUT,
-- @ImaKup OUTPUT (UnvKomArt.MozeArtKom; a-matdok with Konfig alt_sifri_kom_se_dozv D): whether the
-- client has its own code for the article (SifKupArt), and whether it has one for any article, each
-- 'D' or 'N'.
SELECT CASE WHEN EXISTS (SELECT 1 FROM SifKupArt WHERE Sifra_Kup = @Sifra_Kup AND Sifra_art = @Sifra_Art) THEN 'D' ELSE 'N' END AS ImaArt,
       CASE WHEN EXISTS (SELECT 1 FROM SifKupArt WHERE Sifra_Kup = @Sifra_Kup) THEN 'D' ELSE 'N' END AS ImaKup;
