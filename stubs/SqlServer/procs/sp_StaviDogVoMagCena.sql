-- Stand-in for SQL Server: procedure sp_StaviDogVoMagCena (a-azurdok with Konfig daliavtkont 'D' for an issue
-- of a unit that values its stock at the catalogue price, obrKniz.StaviMagCenaOdKatArt): the items of
-- document @DokrID take the article's agreed price (KatArt.DogCena) as their warehouse price, with the
-- item's tax when @DanMagCena is 'D', and that flag.
UPDATE Stavr SET MagCena = ROUND((SELECT IFNULL(k.DogCena, 0) FROM KatArt k WHERE k.Sifra_Art = Stavr.Sifra_Art)
        * CASE WHEN @DanMagCena = 'D' THEN 1 + IFNULL(POsn, 0) / 100.0 ELSE 1 END, 4),
    DanMagCena = CASE WHEN @DanMagCena = 'D' THEN 'D' ELSE 'N' END
WHERE DokrID = @DokrID;
