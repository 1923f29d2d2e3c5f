-- Stand-in for SQL Server: procedure sp_DajOdScanListaGrupirano10 (a-magstavr with Konfig whm and
-- WHMNov10 from its start date, "Od scan lista": MaskMagStavr.cmdOdScanLista): as
-- sp_DajOdScanListaGrupirano, the list's items summed per article, lot and location, the location
-- also as its id (Lokac_ID), which the new warehouse system keeps on the items.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, s.Lokacija, s.Lokacija AS Lokac_ID, s.LotBr, NULL AS RokRed, NULL AS Sifra_KatStatus,
    NULL AS Sifra_KatPak, SUM(s.Kolic) AS Kolic, 0 AS Kolic_Pak, NULL AS SSCC_Oznaka
FROM ScanListaSta s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Oe = @Sifra_OE AND s.Tip_Lista = @Tip_Lista AND s.Broj_Lista = @Broj_Lista
GROUP BY s.Sifra_Art, k.ImeArt, k.EdMera, s.Lokacija, s.LotBr
ORDER BY MIN(s.Rbr);
