-- Stand-in for SQL Server: procedure SP_OptZal_Dozv @Sifra_Oe, @Sifra_Art, @OptDozvoleno OUTPUT
-- (MaskDokrStavki.ProvDozvolenArt, a-matdok with Konfig prov_optdozv Z: an item of a receipt): whether
-- the unit may keep the article (OptZalPoOe.Dozvoleno); NULL when the unit has no levels for it.
SELECT (SELECT Dozvoleno FROM OptZalPoOe WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND Sifra_Art = @Sifra_Art) AS OptDozvoleno;
