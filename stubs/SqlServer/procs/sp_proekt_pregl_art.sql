-- Stand-in for SQL Server: procedure sp_proekt_pregl_art (a-preglproekti by articles, PodgSledProekt /
-- IzvProekt.PreglDokProekt with wDaliPoArt): the items of the documents (Dokr / Stavr, FraNar 'F') and
-- orders (Naracki / StaNaracki, FraNar 'N') that belong to a project, one row per item with its article,
-- quantity, price and value, and the document columns IzvPreglProekt reads when a row is picked; the
-- filters of sp_proekt_pregl_dok plus @Sifra_Od / @Sifra_Do (article range), @Sifra_Gr, @Sifra_Podg,
-- @Kto and @Lokacija (the article's account and location).
WITH D AS (
    SELECT 'F' AS FraNar, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
           d.Sifra_Kup, d.VlIzl, d.Broj_Proekt, t.Obrazec, '' AS PodTipNar, '' AS PlakOpis,
           s.RBr, s.Sifra_Art, s.Kolic, s.DokCena AS Cena
    FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
    WHERE IFNULL(d.Broj_Proekt, '') <> ''
      AND (@ListaDok IS NULL OR instr(',' || @ListaDok || ',', ',' || d.Sifra_dok || ',') > 0)
    UNION ALL
    SELECT 'N', n.Sifra_oe, n.Sifra_nar, n.Broj_nar, n.Datum_nar, n.Sifra_Kup, t.VlIzl, n.Broj_Proekt,
           t.Obrazec, IFNULL(t.PodTipNar, ''), IFNULL(n.PlakOpis, ''), s.RBr, s.Sifra_Art, s.Kolic, s.DokCena
    FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
    WHERE IFNULL(n.Broj_Proekt, '') <> ''
      AND (@ListaNar IS NULL OR instr(',' || @ListaNar || ',', ',' || n.Sifra_nar || ',') > 0))
SELECT D.Broj_Proekt, p.ImeProekt, D.FraNar, D.Sifra_OE, D.Sifra_Dok, D.Broj_Dok, D.Datum_Dok, D.Sifra_Kup, k.ImeKup,
       D.VlIzl, D.Sifra_Art, a.ImeArt, a.EdMera, D.Kolic, D.Cena, D.Kolic * D.Cena AS Iznos,
       D.Obrazec, D.PodTipNar, D.PlakOpis, p.Sifra_Kup AS Sifra_Kup_Proekt
FROM D
JOIN Proekt p ON p.Broj_Proekt = D.Broj_Proekt
LEFT JOIN Komint k ON k.Sifra_Kup = D.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = D.Sifra_Art
LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Broj_Proekt IS NULL OR CAST(D.Broj_Proekt AS INTEGER) = CAST(@Broj_Proekt AS INTEGER))
  AND (@Sifra_OE IS NULL OR D.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Lista_OE IS NULL OR instr(',' || @Lista_OE || ',', ',' || D.Sifra_OE || ',') > 0)
  AND (@Datum_Od IS NULL OR date(D.Datum_Dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(D.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Od IS NULL OR D.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR D.Sifra_Art <= @Sifra_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR a.kto = @Kto) AND (@Lokacija IS NULL OR a.lokacija = @Lokacija)
ORDER BY D.Broj_Proekt, D.Sifra_Art, D.Datum_Dok, D.FraNar, D.Sifra_OE, D.Sifra_Dok, D.Broj_Dok, D.RBr;
