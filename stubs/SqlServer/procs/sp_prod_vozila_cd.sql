-- Stand-in for SQL Server: procedure sp_prod_vozila_cd (a-prod-vozila, IzvCD.ProdVozila): the vehicles
-- sold (outgoing documents' lines of articles with a row in Vozila): unit, document, buyer, vehicle,
-- chassis number (KontrSer, else the vehicle's BrSasija), quantity and value; filters @Sifra_OE or the
-- unit group @Lista_OE, the dates, the article range @Sifra_Od-@Sifra_Do, the buyer @Kto, group and
-- subgroup. Named only: @Zbiren (D picks the summary layout, sp_prod_vozila_cd_zbiren.xml, which reads
-- the same columns).
SELECT d.Sifra_oe AS Sifra_OE, o.ImeOrg, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, k.ImeKup, k.SMesto, s.Sifra_Art, a.ImeArt, IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AS KontrSer,
       s.Kolic, ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN Vozila v ON v.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
WHERE d.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = CAST(@Sifra_OE AS INTEGER))
  AND (@Lista_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Lista_OE))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Od IS NULL OR s.Sifra_Art >= @Sifra_Od)
  AND (@Sifra_Do IS NULL OR s.Sifra_Art <= @Sifra_Do)
  AND (@Kto IS NULL OR d.Sifra_Kup = @Kto)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
ORDER BY d.Sifra_oe, d.Datum_dok, d.Broj_dok;
