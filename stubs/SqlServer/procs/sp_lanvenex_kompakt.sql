-- Stand-in for SQL Server: procedure sp_lanvenex_kompakt @Sifra_art, @Sifra_OE, @Vlez, @Izlez, @Cena
-- OUTPUT (BazaCenGrOrg): the article's inputs and outputs in the unit from the stored items (Stavr)
-- and its current price there (its price change saved last, RazlCeni, else KatArt.Cena, else the
-- catalogue's retail price KatArt.MalCena).
SELECT COALESCE((SELECT SUM(Kolic) FROM Stavr WHERE Sifra_Art = rtrim(@Sifra_art) AND Sifra_OE = @Sifra_OE AND VlIzl = 'V'), 0) AS Vlez,
    COALESCE((SELECT SUM(Kolic) FROM Stavr WHERE Sifra_Art = rtrim(@Sifra_art) AND Sifra_OE = @Sifra_OE AND VlIzl = 'I'), 0) AS Izlez,
    COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = rtrim(@Sifra_art)
              ORDER BY r.RDokID DESC LIMIT 1),
             (SELECT COALESCE(NULLIF(Cena, 0), MalCena) FROM KatArt WHERE Sifra_Art = rtrim(@Sifra_art)), 0) AS Cena;
