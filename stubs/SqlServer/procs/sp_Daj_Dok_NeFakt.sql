-- Stand-in for SQL Server: procedure sp_Daj_Dok_NeFakt (a-zb-prev-form, ObrZbPrevForm.ZemiIspratnici):
-- the delivery notes of the units of group @Sifra_GrOrg, of up to four types, in a period, carried by
-- @Sifra_Prev, that no collective invoice holds yet (DokrZbSta), with their buyer, terms, taxes and
-- the order they came from. @SoAnalizaNarac (the screen always sends 'D': with that order) needs
-- no more.
SELECT d.DokrID AS DokrId, d.Sifra_oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Toc200, d.Danok1, d.Danok2, d.Kasa, d.Rok, d.Spec_Forma_Pec AS spec_forma_pec, d.KojaSmetka AS kojasmetka,
       d.Sifra_Kup, d.Sifra_Obj, k.ImeKup, '' AS ImeObj, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, d.Sifra_Pat,
       d.Sifra_OeNar, d.Sifra_Nar, d.Broj_Nar, '' AS Lokacii_Nar
FROM Dokr d
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
WHERE d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sifra_GrOrg)
  AND d.Sifra_dok IN (CAST(@Sifra_Dok AS INTEGER), CAST(@Sifra_Dok2 AS INTEGER), CAST(@Sifra_Dok3 AS INTEGER), CAST(@Sifra_Dok4 AS INTEGER))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND d.Sifra_Prev = @Sifra_Prev
  AND NOT EXISTS (SELECT 1 FROM DokrZbSta z WHERE z.DokrID = d.DokrID)
ORDER BY d.Sifra_Kup, d.Sifra_Obj, d.Sifra_Pat, d.Datum_dok, d.Broj_dok;
