-- Stand-in for SQL Server: procedure sp_DajDokBezTransNal @Sifra_OE, @Datum_Od, @Datum_Do
-- (MaskTransNal.PredloziNovi): the unit's outgoing goods documents of the period that no transport
-- order carries yet.
SELECT d.DokrID, d.Sifra_oe AS OEDok, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       IFNULL(d.Toc200, 0) AS Toc200, d.Sifra_Kup, k.ImeKup
FROM Dokr d
JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok AND t.Vl_Izl = 'I' AND t.DaliMater = 'D'
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Sifra_OE IS NULL OR d.Sifra_oe = CAST(@Sifra_OE AS INTEGER))
  AND date(d.Datum_dok) >= date(@Datum_Od) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND d.DokrID NOT IN (SELECT DokrID FROM TransNalStav)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
