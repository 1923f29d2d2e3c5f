-- Stand-in for SQL Server: procedure sp_AkcPromoSet_Podigni @Sifra_Art_Paket, @Datum_Dok
-- (BazaTenokAkciiPromo.Set_Podigni, a-matdok with Konfig akciiprodtab: an invoice's package is
-- expanded into its articles on saving): the articles of the package in the promotion active on
-- the document's date (AkciiPromoSta of AkciiPromo), each with its quantity per package, price and
-- discount.
SELECT s.Sifra_Art_Osnoven, s.Kolicina, s.Cena, s.Rabat
FROM AkciiPromoSta s JOIN AkciiPromo a ON a.Ozn_Akcija = s.Ozn_Akcija
WHERE s.Sifra_Art_Paket = rtrim(@Sifra_Art_Paket) AND IFNULL(a.Aktivna, 'D') = 'D'
  AND date(@Datum_Dok) BETWEEN date(a.Datum_Poc) AND date(a.Datum_Kr)
  AND a.Ozn_Akcija = (SELECT a2.Ozn_Akcija FROM AkciiPromoSta s2 JOIN AkciiPromo a2 ON a2.Ozn_Akcija = s2.Ozn_Akcija
                      WHERE s2.Sifra_Art_Paket = rtrim(@Sifra_Art_Paket) AND IFNULL(a2.Aktivna, 'D') = 'D'
                        AND date(@Datum_Dok) BETWEEN date(a2.Datum_Poc) AND date(a2.Datum_Kr)
                      ORDER BY a2.Datum_Poc DESC LIMIT 1)
ORDER BY s.rowid;
