-- Stand-in for SQL Server: procedure sp_AkcPromoSet_DaliE (a-matdok with Konfig akciiprodtab, an
-- issued document's save: MaskDokrStavki.SetEArtiklot): @SetE 'D' when article @Sifra_Art_Paket is
-- a package (set) of a promotion's articles (AkciiPromoSta), @AktivenE 'D' when such a promotion is
-- active and runs on @Datum_Dok.
SELECT CASE WHEN EXISTS (SELECT 1 FROM AkciiPromoSta s WHERE s.Sifra_Art_Paket = @Sifra_Art_Paket) THEN 'D' ELSE 'N' END AS SetE,
    CASE WHEN EXISTS (SELECT 1 FROM AkciiPromoSta s JOIN AkciiPromo a ON a.Ozn_Akcija = s.Ozn_Akcija
                      WHERE s.Sifra_Art_Paket = @Sifra_Art_Paket AND a.Aktivna = 'D'
                        AND date(a.Datum_Poc) <= date(@Datum_Dok) AND date(a.Datum_Kr) >= date(@Datum_Dok)) THEN 'D' ELSE 'N' END AS AktivenE;
