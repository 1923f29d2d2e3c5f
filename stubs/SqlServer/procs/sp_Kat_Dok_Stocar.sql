-- Stand-in for SQL Server: procedure sp_Kat_Dok_Stocar, the livestock documents by category and by
-- unit (a-anal-dok-stocar "Po kat" and "Po orged", IzvMater.PreglAnalDokStocar; the report groups by
-- its PrikPo): the animal lines (DokrStocar) of the documents that sp_Anal_Dok_Stocar lists (the same
-- filters: date range, absent all dates; unit, division, cost centre, direction, document type and
-- number range) summed per unit, category (Tip) and direction: the head count (Broj), weight and value.
SELECT d.Sifra_oe AS Sifra_OE, o.ImeOrg, s.Tip, s.VlIzl, COUNT(*) AS BrStavki, SUM(IFNULL(s.Broj, 0)) AS Broj,
       SUM(IFNULL(s.Tezina, 0)) AS Tezina, ROUND(SUM(IFNULL(s.Tezina, 0) * IFNULL(s.Cena, 0)), 2) AS Iznos
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
WHERE (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
  AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
  AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM)
  AND (@VlIzl IS NULL OR s.VlIzl = @VlIzl)
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_DO IS NULL OR d.Broj_dok <= @Broj_Dok_DO)
GROUP BY d.Sifra_oe, s.Tip, s.VlIzl
ORDER BY d.Sifra_oe, s.Tip, s.VlIzl;
