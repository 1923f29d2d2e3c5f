-- Stand-in for SQL Server: procedure sp_PreglNeazurDok @Sifra_OE, @KoiOE, @Sifra_Dok, @Sifra_Nal,
-- @Datum_Od, @Datum_Do, @Sifra_Kup, @Toc200RazlNula (IzvMater.NeazurDok, a-neazur_dok): the goods
-- documents not yet posted in a journal (Broj_nal empty), by unit, document type, the type's
-- journal type, days and client; @Toc200RazlNula 'D' leaves out those of amount 0.
SELECT d.Sifra_oe AS Sifra_OE, o.ImeOrg, d.Sifra_dok AS Sifra_Dok, t.ImeDok, t.Sifra_Nal, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, d.Sifra_Kup, k.ImeKup, d.Toc200, d.Opis
FROM Dokr d
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE IFNULL(d.Broj_nal, 0) = 0
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Sifra_Nal IS NULL OR t.Sifra_Nal = @Sifra_Nal)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Toc200RazlNula <> 'D' OR IFNULL(d.Toc200, 0) <> 0)
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok;
