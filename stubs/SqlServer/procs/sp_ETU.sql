-- Stand-in for SQL Server: procedure sp_ETU, the record of trade services (a-trg_kniga "Usl",
-- IzvMater.ETU): the items of services (articles with KatArt.smatusl 'U') on the stored outgoing
-- documents (view AnalStavr) of unit @Sifra_OE (all when null) dated @Datum_Od to @Datum_Do (open ends
-- when null), one row each in date order with its document, client, quantity, value without tax, tax
-- and value with tax.
SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.ImeDok, s.Broj_Dok, s.Sifra_Kup, s.ImeKup, s.Sifra_Art, s.ImeArt, s.EdMera,
       s.Kolic, s.Iznos, s.Danok, s.Iznos + s.Danok AS IznosSoDanok
FROM AnalStavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE a.smatusl = 'U' AND s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR s.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR s.Datum_Dok < date(@Datum_Do, '+1 day'))
ORDER BY s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.RBr;
