-- Stand-in for SQL Server: procedure sp_AkcPromoSet_DaliE @Sifra_Art_Paket, @Datum_Dok, @SetE OUTPUT,
-- @AktivenE OUTPUT (BazaTenokAkciiPromo.Set_Dali_E, a-matdok with Konfig akciiprodtab: each item of
-- an invoice on saving): D in @SetE when the article is the package of a promotion (AkciiPromoSta,
-- a-vnes_akciipromo), D in @AktivenE when one such promotion is active on the document's date
-- (AkciiPromo.Aktivna, Datum_Poc .. Datum_Kr).
SELECT CASE WHEN EXISTS (SELECT 1 FROM AkciiPromoSta s WHERE s.Sifra_Art_Paket = rtrim(@Sifra_Art_Paket)) THEN 'D' ELSE 'N' END AS SetE,
       CASE WHEN EXISTS (SELECT 1 FROM AkciiPromoSta s JOIN AkciiPromo a ON a.Ozn_Akcija = s.Ozn_Akcija
                         WHERE s.Sifra_Art_Paket = rtrim(@Sifra_Art_Paket) AND IFNULL(a.Aktivna, 'D') = 'D'
                           AND date(@Datum_Dok) BETWEEN date(a.Datum_Poc) AND date(a.Datum_Kr)) THEN 'D' ELSE 'N' END AS AktivenE;
