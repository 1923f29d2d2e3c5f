-- Stand-in for SQL Server: procedure SP_StaviLokacArt @sifra_art, @lokacija (UnvMater.StaviLokacZaArt;
-- MaskNarPriem, the location typed for an article on an order's receipt): the article's location,
-- KatArt.lokacija.
UPDATE KatArt SET lokacija = @lokacija WHERE Sifra_Art = @sifra_art;
