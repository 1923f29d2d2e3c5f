-- Stand-in for SQL Server: procedure sp_DajKolicArtZaPotrosok @Datum_Dok, @RabNalID, @Sifra_Smena
-- (MaskDokRabNal "popolni kolicina za datum", a-treb-proiz: the quantity the requisition's
-- materials are computed for): how much the work order's receipts from production (DokRabNal
-- Tip_RabStav P, their items in Stavr) brought in on that day, of the shift when given.
SELECT IFNULL(SUM(s.Kolic), 0) AS Kolic
FROM DokRabNal r JOIN Stavr s ON s.DokrID = r.DokrID
WHERE r.RabNalID = @RabNalID AND r.Tip_RabStav = 'P' AND date(r.Datum_Dok) = date(@Datum_Dok)
  AND (@Sifra_Smena IS NULL OR CAST(r.Sifra_Smena AS TEXT) = CAST(@Sifra_Smena AS TEXT));
