-- Stand-in for SQL Server: procedure sp_AkcPromoSet_Podigni (a-matdok with Konfig akciiprodtab, a
-- set's row expanded on save: MaskDokrStavki.RazvijSetoviAkoTreba): the articles that make up
-- package @Sifra_Art_Paket in the active promotion running on @Datum_Dok, each with its quantity in
-- a set, price and discount, in their order.
SELECT s.Sifra_Art_Osnoven, s.Kolicina, s.Cena, s.Rabat FROM AkciiPromoSta s JOIN AkciiPromo a ON a.Ozn_Akcija = s.Ozn_Akcija
WHERE s.Sifra_Art_Paket = @Sifra_Art_Paket AND a.Aktivna = 'D'
  AND date(a.Datum_Poc) <= date(@Datum_Dok) AND date(a.Datum_Kr) >= date(@Datum_Dok)
ORDER BY s.rowid;
