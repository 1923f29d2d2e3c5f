-- Stand-in for SQL Server: procedure sp_KartProm_Analitika (IzvKomerc.ArtTopListaPoKor,
-- PodgProdKartKorAPT5: a-top_poart_kartkor): the register's sales to loyalty cards (document items
-- VlIzl I of documents with Dokr.Sifra_Kor) by card and article, quantity and value, from
-- @Datum_Ska_Od to @Datum_Ska_Do, filtered by unit, buyer, supplier (@Kto), card, articles, group
-- and subgroup; the biggest value first (the report sums them by card or by article).
SELECT d.Sifra_Kor AS Sifra_Kor, COALESCE(k.ImeKor, '') AS ImeKor, s.Sifra_Art AS Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)), 2) AS Vrednost
FROM Dokr d
JOIN Stavr s ON s.DokrID = d.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN KartKor k ON k.Sifra_Kor = d.Sifra_Kor AND k.Sifra_OE = d.Sifra_oe
WHERE COALESCE(d.Sifra_Kor, '') <> '' AND s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Ska_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Ska_Od)) AND (@Datum_Ska_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Ska_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Kor IS NULL OR d.Sifra_Kor = @Sifra_Kor)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
GROUP BY d.Sifra_oe, d.Sifra_Kor, s.Sifra_Art
ORDER BY Vrednost DESC, d.Sifra_Kor, s.Sifra_Art;
