-- Milk intake (ObrOtkupMleko, Prikazi): the suppliers' stored receipts of one unit, document type,
-- day and article, with their quantity, document id and number.
SELECT d.Sifra_Kup, k.ImeKup, s.Kolic, d.DokrID, d.Broj_dok AS Broj_Dok
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND date(d.Datum_dok) = date(@Datum_Dok) AND s.Sifra_Art = @Sifra_Art
ORDER BY d.Sifra_Kup;
