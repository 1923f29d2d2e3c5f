-- Stand-in for SQL Server: procedure SP_Stavi_Art_Drugo5 @Sifra_Art, @Drugo5 (UnvMater.AzFirmaArt;
-- a-matdok, a supplier's receipt saved with "stavi-firma-art" answered yes when the unit's firm
-- flag is on): the article is marked as the firm's @Drugo5 (KatArt.Drugo5).
UPDATE KatArt SET Drugo5 = CAST(@Drugo5 AS INTEGER) WHERE Sifra_Art = @Sifra_Art;
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;
