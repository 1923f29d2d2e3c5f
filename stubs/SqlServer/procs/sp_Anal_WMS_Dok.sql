-- Stand-in for SQL Server: procedure sp_Anal_WMS_Dok (a-anal_WMSdok, IzvWHM.AnalWMSDok): the
-- warehouse items of the unit's documents, one row each with its document, filtered by the
-- document's unit (@Sifra_OE), article range, dates, client, lot, location, expiry range, status,
-- operator (by name), document types (@TipDok, a list such as '20, 860') and pallet code; @KoiOE, a
-- group of units, keeps the documents of its member units (SGrOrg).
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, t.ImeDok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, m.Rbr, m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.Sifra_KatStatus, m.RokRed,
       m.SSCC_Oznaka, m.Paketi, m.Kolic
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
     LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
     LEFT JOIN Operatori o ON o.Sifra_Oper = m.Sifra_Oper
WHERE m.Sifra_Oe_WHM = @Sifra_OE_WHM AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE))
  AND (@Sifra_Art_Od IS NULL OR m.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR m.Sifra_Art <= @Sifra_Art_Do)
  AND (@Datum_Od IS NULL OR d.Datum_dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR d.Datum_dok <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@LotBroj IS NULL OR m.LotBr = @LotBroj)
  AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus) AND (@Sifra_oper IS NULL OR o.Ime_Oper = @Sifra_oper)
  AND (@TipDok IS NULL OR (', ' || @TipDok || ', ') LIKE ('%, ' || d.Sifra_dok || ', %'))
  AND (@SSCC_Oznaka IS NULL OR m.SSCC_Oznaka = @SSCC_Oznaka)
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok, m.Rbr, m.MagStavrID;
