-- Stand-in for SQL Server: procedure SP_IzmeniDogCena @sifra_art, @dogcena (a-devkalk: the agreed
-- prices of an order taken over with Konfig sifavtodel D, MaskDevKalk.AzurDogCeni, and the sale
-- prices the price analysis (button m-analiza) writes at once): the article's agreed sale price
-- KatArt.DogCena becomes @dogcena.
UPDATE KatArt SET DogCena = @dogcena WHERE Sifra_Art = @sifra_art;
