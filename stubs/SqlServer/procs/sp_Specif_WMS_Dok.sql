-- Stand-in for SQL Server: procedure sp_Specif_WMS_Dok (a-spec_WMSdok, IzvWHM.AnalWMSDok): what
-- the unit's warehouse documents took in and gave out, by document type and article, from the
-- warehouse items (in: quantities above zero, out: below), filtered as sp_Anal_WMS_Dok is.
SELECT d.Sifra_dok AS Sifra_Dok, t.ImeDok, m.Sifra_Art, k.ImeArt, k.EdMera,
       SUM(max(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END, 0)) AS Vlez, SUM(max(-(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END), 0)) AS Izlez,
       SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Saldo, COUNT(DISTINCT d.DokrID) AS BrDok
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
     LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN Operatori o ON o.Sifra_Oper = m.Sifra_Oper
WHERE m.Sifra_Oe_WHM = @Sifra_OE_WHM AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Art_Od IS NULL OR m.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR m.Sifra_Art <= @Sifra_Art_Do)
  AND (@Datum_Od IS NULL OR d.Datum_dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR d.Datum_dok <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@LotBroj IS NULL OR m.LotBr = @LotBroj)
  AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus) AND (@Sifra_oper IS NULL OR o.Ime_Oper = @Sifra_oper)
  AND (@TipDok IS NULL OR (', ' || @TipDok || ', ') LIKE ('%, ' || d.Sifra_dok || ', %'))
GROUP BY d.Sifra_dok, t.ImeDok, m.Sifra_Art, k.ImeArt, k.EdMera
ORDER BY d.Sifra_dok, m.Sifra_Art;
