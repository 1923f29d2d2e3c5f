-- Stand-in for SQL Server: procedure sp_PromRazlFixArt, one of an article's fixed prices changed
-- from a date (ObrPromFixCArt, a-promfixcart; @KojaCena 1, 2, 3 the catalog's first three prices,
-- 7 the special one): a changed price is kept in RazlFix (40-analizi.sql) for that date, replacing
-- an earlier change of the same price and date, and with @SmeniTekCena 'D' it becomes the
-- article's price at once. An unchanged price leaves both alone.
DELETE FROM RazlFix WHERE Sifra_Art = @Sifra_art AND TIP = @KojaCena AND date(Datum_VaziOd) = date(@Datum_VaziOd)
    AND @NovaCena <> @StaraCena;
INSERT INTO RazlFix (Sifra_Art, Datum_VaziOd, TIP, Stara_Cena, Nova_Cena, SmeniTekCena)
SELECT @Sifra_art, date(@Datum_VaziOd), @KojaCena, @StaraCena, @NovaCena, @SmeniTekCena WHERE @NovaCena <> @StaraCena;
UPDATE KatArt SET
    DogCena = CASE WHEN @KojaCena = '1' THEN @NovaCena ELSE DogCena END,
    MalCena = CASE WHEN @KojaCena = '2' THEN @NovaCena ELSE MalCena END,
    GotCena = CASE WHEN @KojaCena = '3' THEN @NovaCena ELSE GotCena END,
    SpeCena = CASE WHEN @KojaCena = '7' THEN @NovaCena ELSE SpeCena END
WHERE Sifra_Art = @Sifra_art AND @SmeniTekCena = 'D' AND @NovaCena <> @StaraCena;
