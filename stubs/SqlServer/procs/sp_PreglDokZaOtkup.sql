-- Stand-in for SQL Server: procedure sp_PreglDokZaOtkup @Datum_Od, @Datum_Do, @Sifra_Oe, @Sifra_Dok, @KDrugo1
-- (a-isplatni_listi in a site of Konfig drzava 'SR'; IzvOtkup.IsplatniListiSR, which sends unit 2 and
-- type 8): the purchase documents of that unit and type dated from @Datum_Od to @Datum_Do, one row a
-- document with the seller (code, name, place, giro account and bank; @KDrugo1 only the sellers of
-- that mark, Komint.Kdrugo1) and the value of its items (Stavr, at the document price).
SELECT d.Sifra_Kup, k.ImeKup, k.SMesto, k.Ziro, k.Banka, k.Kdrugo1, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok,
       d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       COALESCE((SELECT ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena)), 2) FROM Stavr s WHERE s.DokrID = d.DokrID), 0) AS Iznos
FROM Dokr d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1)
ORDER BY k.ImeKup, d.Sifra_Kup, d.Datum_dok, d.Broj_dok;
