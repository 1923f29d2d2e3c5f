-- Stand-in for SQL Server: procedure sp_Pregl_Smetki (PodgKorisnici "D", a-dnizv_kor: the daily
-- report of the cards): the register's documents with a loyalty card (Dokr.Sifra_Kor) dated
-- @Datum_Od .. @Datum_Do, of the units, card code range, card type, the card's buyer and activity
-- given: @FraUpl F each document with its value, U each of its payments (KPlkProm through the
-- receipt, KPromet: Grp_Kasa the document type, Departm its number), of payment method @Sifra_Nac
-- if given.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, date(d.Datum_dok) AS Datum_Dok,
       d.Sifra_Kor AS Sifra_Kor, COALESCE(k.ImeKor, '') AS ImeKor, COALESCE(k.Sifra_Kup, '') AS Sifra_Kup,
       CASE WHEN @FraUpl = 'U' THEN p.Sifra_Nac ELSE '' END AS Sifra_Nac, CASE WHEN @FraUpl = 'U' THEN COALESCE(n.ImeNac, '') ELSE '' END AS ImeNac,
       ROUND(CASE WHEN @FraUpl = 'U' THEN p.Iznos
                  ELSE (SELECT SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) FROM Stavr s WHERE s.DokrID = d.DokrID) END, 2) AS Iznos
FROM Dokr d
LEFT JOIN KartKor k ON k.Sifra_Kor = d.Sifra_Kor AND k.Sifra_OE = d.Sifra_oe
LEFT JOIN KPromet r ON @FraUpl = 'U' AND r.Sifra_oe = d.Sifra_oe AND r.Grp_Kasa = d.Sifra_dok AND r.Departm = CAST(d.Broj_dok AS TEXT)
LEFT JOIN KPlkProm p ON p.Sifra_oe = r.Sifra_oe AND p.Grp_Kasa = r.Grp_Kasa AND p.BrKasa = r.BrKasa AND p.Broj_Ska = r.Broj_Ska
LEFT JOIN NacPlak n ON n.Sifra_Nac = p.Sifra_Nac
WHERE COALESCE(d.Sifra_Kor, '') <> ''
  AND (@FraUpl <> 'U' OR p.Sifra_Nac IS NOT NULL)
  AND (@Sifra_Nac IS NULL OR p.Sifra_Nac = @Sifra_Nac)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR ',' || @KoiOE || ',' LIKE '%,' || d.Sifra_oe || ',%')
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (@Sifra_TipKartKor IS NULL OR k.Sifra_TipKartKor = @Sifra_TipKartKor)
  AND (@Sifra_Kor_Od IS NULL OR d.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR d.Sifra_Kor <= @Sifra_Kor_Do)
  AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
ORDER BY d.Datum_dok, d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
