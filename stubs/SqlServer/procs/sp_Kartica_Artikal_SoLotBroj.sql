-- Stand-in for SQL Server: procedure sp_Kartica_Artikal_SoLotBroj, the card of an article (or of a
-- lot) by lot and location from the warehouse items (a-mag_kartart, IzvWHM.KartArtLot): each
-- warehouse item of the documents in the date range with its document, in and out; @PrethVlez /
-- @PrethIzlez are what came in and went out before @Datum_Od. Filters: unit (@Sifra_OE, or the
-- list @KoiOE), article, client, lot, location, expiry range, status, SSCC.
SELECT IFNULL(SUM(max(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END, 0)), 0) AS PrethVlez,
       IFNULL(SUM(max(-(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END), 0)), 0) AS PrethIzlez
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
WHERE @Datum_Od IS NOT NULL AND d.Datum_dok < date(@Datum_Od)
  AND (@Sifra_OE IS NULL OR m.Sifra_Oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || m.Sifra_Oe || ',%')
  AND (@Sifra_Art IS NULL OR m.Sifra_Art = @Sifra_Art) AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@LotBroj IS NULL OR m.LotBr = @LotBroj) AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus) AND (@SSCC_Oznaka IS NULL OR m.SSCC_Oznaka = @SSCC_Oznaka);
SELECT d.Datum_dok AS Datum_Dok, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Sifra_Kup, k.ImeKup,
       m.Sifra_Art, a.ImeArt, a.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.Sifra_KatStatus, m.SSCC_Oznaka,
       max(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END, 0) AS Vlez, max(-(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END), 0) AS Izlez, m.Paketi
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = m.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Datum_Od IS NULL OR d.Datum_dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR d.Datum_dok < date(@Datum_Do, '+1 day'))
  AND (@Sifra_OE IS NULL OR m.Sifra_Oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || m.Sifra_Oe || ',%')
  AND (@Sifra_Art IS NULL OR m.Sifra_Art = @Sifra_Art) AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@LotBroj IS NULL OR m.LotBr = @LotBroj) AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus) AND (@SSCC_Oznaka IS NULL OR m.SSCC_Oznaka = @SSCC_Oznaka)
ORDER BY d.Datum_dok, d.DokrID, m.Rbr;
