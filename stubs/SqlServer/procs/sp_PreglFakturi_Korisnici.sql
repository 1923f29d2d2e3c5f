-- Stand-in for SQL Server: procedure sp_PreglFakturi_Korisnici, the invoices bought by card holders
-- (a-kart_preglfakt, PodgKorisnici "PF" -> IzvMater.KorPreglFakt, layout crKorPreglFakt): per
-- document (Dokr) with a card holder (Sifra_Kor, KartKor) its unit, type, number, date, buyer, holder
-- and amount (the items' Kolic * Cena, Stavr). Filters: unit, type, number and date ranges, buyer
-- range, @Bez_Sifra_Kup left out, in/out (@VlIzl), printed on the fiscal printer (@PecFisc), agent
-- and place.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       IFNULL(d.Sifra_Kup, '') AS Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup, d.Sifra_Kor,
       IFNULL(kk.ImeKor, '') AS ImeKor,
       IFNULL((SELECT SUM(s.Kolic * s.Cena) FROM Stavr s WHERE s.DokrID = d.DokrID), 0) AS Iznos
FROM Dokr d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
     LEFT JOIN KartKor kk ON kk.Sifra_Kor = d.Sifra_Kor AND kk.Sifra_OE = d.Sifra_oe
WHERE IFNULL(d.Sifra_Kor, '') <> ''
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE) AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Bez_Sifra_Kup IS NULL OR IFNULL(d.Sifra_Kup, '') <> @Bez_Sifra_Kup)
  AND (@VlIzl IS NULL OR d.VlIzl = @VlIzl)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D') = (IFNULL(d.Pec_Fisc, 0) <> 0))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat) AND (@Sifra_Mest IS NULL OR d.Sifra_Mest = @Sifra_Mest)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
