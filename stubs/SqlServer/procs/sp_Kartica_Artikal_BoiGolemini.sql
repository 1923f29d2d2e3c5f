-- Stand-in for SQL Server: procedure sp_Kartica_Artikal_BoiGolemini (IzvMater.KartArtPelveLin, the
-- article's card by colour and size a-kartart-pelvelin, PodgKartArtPelveLin): the items (Stavr) of
-- article @Sifra_Art in unit @Sifra_OE or the units of group @KoiOE (SGrOrg), for client @Sifra_Kup
-- (the document's), dated @Datum_Od to @Datum_Do, inputs (Vlez) and outputs (Izlez) with the
-- document's client and price; @PrethVlez and @PrethIzlez the inputs and outputs before @Datum_Od
-- (the card's opening). The stand-in's items keep no colour or size (as sp_Zaliha_Datum_BoiGolemini),
-- so each stands under a blank one, and a colour @Sifra_Boja or size @Sifra_Velic asked for finds none.
SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END), 0) AS PrethVlez,
       IFNULL(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END), 0) AS PrethIzlez
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.Sifra_Art = @Sifra_Art AND @Datum_Od IS NOT NULL AND date(s.Datum_Dok) < date(@Datum_Od)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND @Sifra_Boja IS NULL AND @Sifra_Velic IS NULL;
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, d.Sifra_Kup, k.ImeKup, s.VlIzl,
       NULL AS Sifra_Boja, '' AS ImeBoja, NULL AS Sifra_Velic, '' AS ImeVelic,
       CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez,
       CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       COALESCE(NULLIF(s.DokCena, 0), s.Cena) AS Cena, s.Sifra_Art, a.ImeArt, a.EdMera
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND @Sifra_Boja IS NULL AND @Sifra_Velic IS NULL
ORDER BY s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok;
