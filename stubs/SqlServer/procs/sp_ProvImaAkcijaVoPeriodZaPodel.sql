-- Stand-in for SQL Server: procedure sp_ProvImaAkcijaVoPeriodZaPodel @Datum_Poc, @Datum_Kr, @Sifra_Podelba,
-- @Ozn_akcija (MaskAkciiPromo, a-vnes_akciipromo with Konfig AkciiPodelKup 1: a promotion saved):
-- the base articles of the other promotions of the same client division whose period meets this
-- one's, with the promotion and the article's name.
SELECT a.Ozn_Akcija, s.Sifra_Art_Osnoven, k.ImeArt
FROM AkciiPromo a JOIN AkciiPromoSta s ON s.Ozn_Akcija = a.Ozn_Akcija LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art_Osnoven
WHERE a.Sifra_Podelba = @Sifra_Podelba AND a.Ozn_Akcija <> @Ozn_akcija
  AND date(a.Datum_Poc) <= date(@Datum_Kr) AND date(a.Datum_Kr) >= date(@Datum_Poc)
ORDER BY a.Ozn_Akcija, s.Sifra_Art_Osnoven;
