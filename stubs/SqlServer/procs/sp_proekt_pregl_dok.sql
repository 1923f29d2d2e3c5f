-- Stand-in for SQL Server: procedure sp_proekt_pregl_dok (a-preglproekti by documents, PodgSledProekt /
-- IzvProekt.PreglDokProekt): the documents (Dokr, FraNar 'F') and orders (Naracki, FraNar 'N') that belong
-- to a project (Broj_Proekt, sent as a number), with their client, value and the project's client, in the
-- columns IzvPreglProekt reads when a row is picked; filters @Sifra_OE, @Lista_OE (comma list), @Datum_Od,
-- @Datum_Do, @ListaDok / @ListaNar (comma lists of document / order types, "-999" for none).
WITH D AS (
    SELECT 'F' AS FraNar, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
           d.Sifra_Kup, d.VlIzl, d.Broj_Proekt, d.Toc200 AS Iznos, d.Opis, t.Obrazec, '' AS PodTipNar, '' AS PlakOpis
    FROM Dokr d LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
    WHERE IFNULL(d.Broj_Proekt, '') <> ''
      AND (@ListaDok IS NULL OR instr(',' || @ListaDok || ',', ',' || d.Sifra_dok || ',') > 0)
    UNION ALL
    SELECT 'N', n.Sifra_oe, n.Sifra_nar, n.Broj_nar, n.Datum_nar, n.Sifra_Kup, t.VlIzl, n.Broj_Proekt, n.Toc200, n.TekstPred,
           t.Obrazec, IFNULL(t.PodTipNar, ''), IFNULL(n.PlakOpis, '')
    FROM Naracki n LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
    WHERE IFNULL(n.Broj_Proekt, '') <> ''
      AND (@ListaNar IS NULL OR instr(',' || @ListaNar || ',', ',' || n.Sifra_nar || ',') > 0))
SELECT D.Broj_Proekt, p.ImeProekt, D.FraNar, D.Sifra_OE, D.Sifra_Dok, D.Broj_Dok, D.Datum_Dok, D.Sifra_Kup, k.ImeKup,
       D.VlIzl, D.Iznos, D.Opis, D.Obrazec, D.PodTipNar, D.PlakOpis, p.Sifra_Kup AS Sifra_Kup_Proekt
FROM D
JOIN Proekt p ON p.Broj_Proekt = D.Broj_Proekt
LEFT JOIN Komint k ON k.Sifra_Kup = D.Sifra_Kup
WHERE (@Broj_Proekt IS NULL OR CAST(D.Broj_Proekt AS INTEGER) = CAST(@Broj_Proekt AS INTEGER))
  AND (@Sifra_OE IS NULL OR D.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Lista_OE IS NULL OR instr(',' || @Lista_OE || ',', ',' || D.Sifra_OE || ',') > 0)
  AND (@Datum_Od IS NULL OR date(D.Datum_Dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(D.Datum_Dok) <= date(@Datum_Do))
ORDER BY D.Broj_Proekt, D.Datum_Dok, D.FraNar, D.Sifra_OE, D.Sifra_Dok, D.Broj_Dok;
