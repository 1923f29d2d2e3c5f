-- Stand-in for SQL Server: procedure sp_Pecati_Whm_LokEtik, the labels of a unit's warehouse
-- locations (a-pec_lok_whm, PecEtik2): the locations of unit @Sifra_Oe with their name, section
-- (Solsalix_ID), coordinates and barcode; filtered by the location @Lokac_ID, the coordinates
-- @Lokac_X, @Lokac_Y, @Lokac_Z and @Lokac_W when given, and the locations ticked in the screen's
-- list (@Lokac_ID_Izbor, their codes in quotes and commas) when given.
SELECT l.Sifra_Oe, l.Lokac_ID, l.Lokac_Ime, l.Solsalix_ID, IFNULL(l.Lokac_X, '') AS Lokac_X, IFNULL(l.Lokac_Y, '') AS Lokac_Y,
       IFNULL(l.Lokac_Z, '') AS Lokac_Z, IFNULL(l.Lokac_W, '') AS Lokac_W, IFNULL(l.Lokac_BarKod, '') AS Lokac_Barkod
FROM WhmLokacija l
WHERE (@Sifra_Oe IS NULL OR l.Sifra_Oe = @Sifra_Oe) AND (@Lokac_ID IS NULL OR l.Lokac_ID = @Lokac_ID)
  AND (@Lokac_X IS NULL OR l.Lokac_X = @Lokac_X) AND (@Lokac_Y IS NULL OR l.Lokac_Y = @Lokac_Y)
  AND (@Lokac_Z IS NULL OR l.Lokac_Z = @Lokac_Z) AND (@Lokac_W IS NULL OR l.Lokac_W = @Lokac_W)
  AND (@Lokac_ID_Izbor IS NULL OR instr(@Lokac_ID_Izbor, '''' || l.Lokac_ID || '''') > 0)
ORDER BY l.Lokac_ID;
