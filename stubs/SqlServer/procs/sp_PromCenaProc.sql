-- Stand-in for SQL Server: procedure sp_PromCenaProc (ObrPromCenaProc): the prices of the articles
-- chosen by subgroup, group, supplier (KatArt.Kto) or code range raised (or lowered) by @Procent
-- percent, rounded to two decimals, in the unit @Sifra_OE; each change kept in PromCeni.
INSERT INTO PromCeni (Sifra_oe, Sifra_Art, Datum_Dok, StaraCena, NovaCena, DanCena, Akciska_Prod)
SELECT CAST(@Sifra_OE AS INTEGER), k.Sifra_Art, @Datum, k.Cena, ROUND(k.Cena * (1 + @Procent / 100.0), 2), '', 'N'
FROM KatArt k LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do);
UPDATE KatArt SET Cena = ROUND(Cena * (1 + @Procent / 100.0), 2), Datum_Cena = @Datum
WHERE (@Sifra_Podg IS NULL OR Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR Sifra_Podg IN (SELECT Sifra_Podg FROM Podgrupi WHERE Sifra_Gr = @Sifra_Gr))
  AND (@Kto IS NULL OR Kto = @Kto) AND (@Sifra_Art_Od IS NULL OR Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR Sifra_Art <= @Sifra_Art_Do);
