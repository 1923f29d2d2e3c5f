-- Stand-in for SQL Server: procedure sp_AkciiPromo_tlk_Zapisi_Poedinecno (a-presmakcrabat, ObrPresmAkcRabat,
-- option Poedinecno): the promotion discount put one by one on the sales lines of unit @Sifra_Oe between
-- @Datum_Od and @Datum_Do: as sp_AkciiPromo_tlk_Zapisi, a line that carries a promotion package takes the
-- discount (Rabat) of its article in that package's promotion in force on the document's date, and a line
-- of such an article sold on its own (no package) takes its article's discount in a promotion in force
-- (the first by Ozn_Akcija). @KojaObr ('P') is sent along and not needed.
UPDATE Stavr SET Uces = (
    SELECT ps.Rabat FROM AkciiPromoSta ps JOIN AkciiPromo ap ON ap.Ozn_Akcija = ps.Ozn_Akcija
    WHERE ps.Sifra_Art_Osnoven = Stavr.Sifra_Art
      AND (IFNULL(Stavr.Sifra_Art_Paket, '') = '' OR ps.Sifra_Art_Paket = Stavr.Sifra_Art_Paket)
      AND date(Stavr.Datum_Dok) BETWEEN date(ap.Datum_Poc) AND date(ap.Datum_Kr)
    ORDER BY ap.Ozn_Akcija LIMIT 1)
WHERE Sifra_OE = CAST(trim(@Sifra_Oe) AS INT)
  AND date(Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND EXISTS (SELECT 1 FROM AkciiPromoSta ps JOIN AkciiPromo ap ON ap.Ozn_Akcija = ps.Ozn_Akcija
      WHERE ps.Sifra_Art_Osnoven = Stavr.Sifra_Art
        AND (IFNULL(Stavr.Sifra_Art_Paket, '') = '' OR ps.Sifra_Art_Paket = Stavr.Sifra_Art_Paket)
        AND date(Stavr.Datum_Dok) BETWEEN date(ap.Datum_Poc) AND date(ap.Datum_Kr));
