-- Stand-in for SQL Server: procedure sp_PregledSostav (IzvMatic.Sostav where Konfig kojafirma is CALNOREL:
-- a-pr_sostav, a-sostav's review): the stored bills of material (Sostav) of the finished articles
-- @Artikal_Od..Do, of the materials @Surovina_Od..Do, each material with its quantity for Za_Kolku of the
-- article and its price: @PoNabCena N the stored one, D the material's current purchase price in the
-- catalogue (KatArt.Nabavna), P its average purchase price from what came into unit @Sifra_Oe (all
-- units without it; document items VlIzl V), with the value. @Grupa_Oe and @Proiz_Sema are taken and
-- not applied.
WITH Pros AS (
    SELECT s.Sifra_Art, SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena)) / NULLIF(SUM(s.Kolic), 0) AS Cena
    FROM Stavr s
    WHERE s.VlIzl = 'V' AND (@Sifra_Oe IS NULL OR s.Sifra_OE = @Sifra_Oe)
    GROUP BY s.Sifra_Art)
SELECT s.Sifra_Art, g.ImeArt AS ImeArt, g.EdMera AS EdMera, s.Za_Kolku, s.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera AS EdMeraSur,
       s.Ima_Kolic,
       ROUND(CASE @PoNabCena WHEN 'D' THEN k.Nabavna WHEN 'P' THEN COALESCE(p.Cena, 0) ELSE s.Cena END, 4) AS Cena,
       ROUND(s.Ima_Kolic * CASE @PoNabCena WHEN 'D' THEN k.Nabavna WHEN 'P' THEN COALESCE(p.Cena, 0) ELSE s.Cena END, 4) AS Vrednost
FROM Sostav s
JOIN KatArt g ON g.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
LEFT JOIN Pros p ON p.Sifra_Art = s.Sifra_Sur
WHERE (@Artikal_Od IS NULL OR s.Sifra_Art >= @Artikal_Od) AND (@Artikal_Do IS NULL OR s.Sifra_Art <= @Artikal_Do)
  AND (@Surovina_Od IS NULL OR s.Sifra_Sur >= @Surovina_Od) AND (@Surovina_Do IS NULL OR s.Sifra_Sur <= @Surovina_Do)
ORDER BY s.Sifra_Art, s.rowid;
