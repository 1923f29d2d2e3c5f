-- Stand-in for SQL Server: procedure sp_902 @Sifra_oe, @Sifra_art, @KrCena, @DanKrCena, @Datum_Dok,
-- @Akciska_Prod (ObrPromCena, ObrPromCeniGrupno): a new price of the article in the unit, kept in
-- PromCeni with the price it replaces, and the article's price (KatArt.Cena, which SP_lanvenex_opsiren
-- gives the screens) from then on.
INSERT INTO PromCeni (Sifra_oe, Sifra_Art, Datum_Dok, StaraCena, NovaCena, DanCena, Akciska_Prod)
SELECT CAST(@Sifra_oe AS INTEGER), k.Sifra_Art, @Datum_Dok, k.Cena, @KrCena, @DanKrCena, @Akciska_Prod
FROM KatArt k WHERE k.Sifra_Art = @Sifra_art;
UPDATE KatArt SET Cena = @KrCena, Datum_Cena = @Datum_Dok WHERE Sifra_Art = @Sifra_art;
