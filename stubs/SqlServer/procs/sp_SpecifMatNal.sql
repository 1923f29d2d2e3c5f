-- Stand-in for SQL Server: procedure sp_SpecifMatNal @Sifra_Nal, @Sifra_OE, @Sifra_Prim,
-- @Broj_Nal_Od, @Broj_Nal_Do, @Datum_Nal_Od, @Datum_Nal_Do, @Sifra_Za, @VlIzl (IzvNal.SpecMatNal,
-- a-specmatnal): the goods documents posted in the journals of a type, numbers and days, of a
-- unit and receiving unit, with buyers (1) or suppliers (2), in or out.
SELECT d.Sifra_nal AS Sifra_Nal, d.Broj_nal AS Broj_Nal, COALESCE(n.Datum_Nal, d.Datum_dok) AS Datum_Nal, d.Sifra_oe AS Sifra_OE, o.ImeOrg, d.Sifra_dok AS Sifra_Dok,
       t.ImeDok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok, d.VlIzl, d.Sifra_Kup, k.ImeKup, d.Toc200, d.Danok1, d.Danok2,
       d.Magvr, d.Marza
FROM Dokr d
LEFT JOIN Nalozi n ON n.Sifra_Nal = d.Sifra_nal AND n.Broj_Nal = d.Broj_nal
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE IFNULL(d.Broj_nal, 0) <> 0
  AND (@Sifra_Nal IS NULL OR d.Sifra_nal = @Sifra_Nal)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = @Sifra_Prim)
  AND (@Broj_Nal_Od IS NULL OR d.Broj_nal >= @Broj_Nal_Od)
  AND (@Broj_Nal_Do IS NULL OR d.Broj_nal <= @Broj_Nal_Do)
  AND (@Datum_Nal_Od IS NULL OR date(COALESCE(n.Datum_Nal, d.Datum_dok)) >= date(@Datum_Nal_Od))
  AND (@Datum_Nal_Do IS NULL OR date(COALESCE(n.Datum_Nal, d.Datum_dok)) <= date(@Datum_Nal_Do))
  AND (@Sifra_Za IS NULL OR d.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@VlIzl IS NULL OR d.VlIzl = @VlIzl)
ORDER BY d.Sifra_nal, d.Broj_nal, d.Datum_dok, d.Sifra_dok, d.Broj_dok;
