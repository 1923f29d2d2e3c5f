-- Stand-in for SQL Server: procedure sp_Pregled_MatNal @Sifra_Nal, @Broj_Nal, @Sifra_OE,
-- @Sifra_Prim, @VlIzl, @TipDok (IzvNal.MatNalog, a-pregmatnal): the items of the goods documents
-- posted in journal @Sifra_Nal/@Broj_Nal, in or out (@VlIzl), of a unit and receiving unit.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, t.ImeDok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, k.ImeKup, s.RBr, s.Sifra_Art, a.imeart AS ImeArt, a.Edmera AS EdMera, s.Kolic, s.Cena,
       s.Kolic * s.Cena AS Iznos, s.Kolic * s.Cena * s.Uces / 100 AS Rabat, s.NabCena, s.MagCena, s.POsn, s.PTar
FROM Dokr d
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_nal = @Sifra_Nal AND d.Broj_nal = @Broj_Nal
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = @Sifra_Prim)
  AND (@VlIzl IS NULL OR d.VlIzl = @VlIzl)
  AND (@TipDok IS NULL OR ',' || replace(@TipDok, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok, s.RBr;
