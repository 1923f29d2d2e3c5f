-- Stand-in for SQL Server: procedure sp_PromeniNPSKatArt @Sifra_art, @NovaCena (UnvMater.SmeniNPSVoKatArt;
-- a-devkalk's save with Konfig AzNPSSoKalk, "change the article's purchase price from the
-- calculation"): the article's purchase price (KatArt.Nabavna) becomes @NovaCena as given.
UPDATE KatArt SET Nabavna = CAST(@NovaCena AS REAL) WHERE Sifra_Art = @Sifra_art;
