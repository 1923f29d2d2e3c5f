-- Stand-in for SQL Server: procedure sp_IzvZaFiksniTrosoci (a-pregl_fixtros): the fixed costs the
-- products made carry by scheme @Proiz_Sema (ProizvTrosFix: a cost article and its amount a unit
-- made): the items of the receipts from production (DokRabNal 'P') of unit @Sifra_Oe or of the
-- units of group @Grupa_Oe, in the article, date and number ranges (a NULL bound is open), one row
-- an item and cost article with the cost.
SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic,
    f.Proiz_Sema, f.Sifra_Art AS Sifra_Tros, t.ImeArt AS ImeTros, f.Cena AS CenaTros, ROUND(s.Kolic * f.Cena, 2) AS IznosTros
FROM DokRabNal l JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
    JOIN ProizvTrosFix f ON f.Proiz_Sema = CAST(@Proiz_Sema AS TEXT)
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN KatArt t ON t.Sifra_Art = f.Sifra_Art
WHERE l.Tip_RabStav = 'P' AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
  AND (@Grupa_Oe IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Grupa_Oe))
  AND (@Artikal_Od IS NULL OR s.Sifra_Art >= @Artikal_Od) AND (@Artikal_Do IS NULL OR s.Sifra_Art <= @Artikal_Do)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
ORDER BY d.Sifra_oe, d.Datum_dok, d.Broj_dok, s.Sifra_Art, f.rowid;
