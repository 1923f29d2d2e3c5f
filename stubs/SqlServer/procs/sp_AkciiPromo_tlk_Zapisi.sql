-- Stand-in for SQL Server: procedure sp_AkciiPromo_tlk_Zapisi (a-presmakcrabat, ObrPresmAkcRabat): the
-- promotion discount put on the sales lines of unit @Sifra_Oe between @Datum_Od and @Datum_Do that carry
-- a promotion package: each line takes the discount (Rabat) of its article in the package's promotion
-- in force on the document's date; @KojaObr 'O' leaves out a package's first article.
UPDATE Stavr SET Uces = (
    SELECT ps.Rabat FROM AkciiPromoSta ps JOIN AkciiPromo ap ON ap.Ozn_Akcija = ps.Ozn_Akcija
    WHERE ps.Sifra_Art_Paket = Stavr.Sifra_Art_Paket AND ps.Sifra_Art_Osnoven = Stavr.Sifra_Art
      AND date(Stavr.Datum_Dok) BETWEEN date(ap.Datum_Poc) AND date(ap.Datum_Kr) LIMIT 1)
WHERE IFNULL(Sifra_Art_Paket, '') <> '' AND Sifra_OE = CAST(trim(@Sifra_Oe) AS INT)
  AND date(Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND EXISTS (SELECT 1 FROM AkciiPromoSta ps JOIN AkciiPromo ap ON ap.Ozn_Akcija = ps.Ozn_Akcija
      WHERE ps.Sifra_Art_Paket = Stavr.Sifra_Art_Paket AND ps.Sifra_Art_Osnoven = Stavr.Sifra_Art
        AND date(Stavr.Datum_Dok) BETWEEN date(ap.Datum_Poc) AND date(ap.Datum_Kr)
        AND (IFNULL(@KojaObr, 'S') <> 'O' OR ps.Sifra_Art_Osnoven <> (SELECT MIN(x.Sifra_Art_Osnoven) FROM AkciiPromoSta x
            WHERE x.Ozn_Akcija = ps.Ozn_Akcija AND x.Sifra_Art_Paket = ps.Sifra_Art_Paket)));
