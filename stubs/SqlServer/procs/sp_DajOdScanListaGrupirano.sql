-- Stand-in for SQL Server: procedure sp_DajOdScanListaGrupirano (a-magstavr with Konfig whm, a
-- scan list picked under "Od scan lista": MaskMagStavr.cmdOdScanLista): what list @Sifra_OE /
-- @Tip_Lista / @Broj_Lista scanned, summed per article, lot and location, with the article's name
-- and unit, as the document's warehouse items (no packages, expiry, status or pallet are scanned).
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, s.Lokacija, s.LotBr, NULL AS RokRed, NULL AS Sifra_KatStatus, NULL AS Sifra_KatPak,
    SUM(s.Kolic) AS Kolic, 0 AS Kolic_Pak, NULL AS SSCC_Oznaka
FROM ScanListaSta s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Oe = @Sifra_OE AND s.Tip_Lista = @Tip_Lista AND s.Broj_Lista = @Broj_Lista
GROUP BY s.Sifra_Art, k.ImeArt, k.EdMera, s.Lokacija, s.LotBr
ORDER BY MIN(s.Rbr);
