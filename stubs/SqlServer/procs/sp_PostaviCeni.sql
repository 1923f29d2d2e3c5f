-- Stand-in for SQL Server: procedure sp_PostaviCeni @sifra_art, @dogcena, @malcena, @gotcena,
-- @fakturna (MaskDokrStavki.ZapisiFceAkoTreba, a-matdok with Konfig ceni_fix_kolku above 0: the
-- fixed prices changed in an item's price panel): the article's agreed, retail, cash and invoice
-- prices (KatArt.DogCena, MalCena, GotCena, Fakturna) become the typed ones.
UPDATE KatArt SET DogCena = @dogcena, MalCena = @malcena, GotCena = @gotcena, Fakturna = @fakturna
WHERE Sifra_Art = rtrim(@sifra_art);
