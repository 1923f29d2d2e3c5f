-- Stand-in for SQL Server: procedure sp_Pregl_WhmLokacii, the locations of a unit, of one section
-- when @Solsalix_ID is given, with their section's name (a-prlokacmag, IzvWHM.LokaciiVoMagacin).
SELECT l.Sifra_Oe, l.Solsalix_ID, s.Solsalix_Ime, l.Lokac_ID, l.Lokac_Ime, l.Lokac_BarKod
FROM WhmLokacija l LEFT JOIN WhmSekcija s ON s.Sifra_Oe = l.Sifra_Oe AND s.Solsalix_ID = l.Solsalix_ID
WHERE (@Sifra_Oe IS NULL OR l.Sifra_Oe = @Sifra_Oe) AND (@Solsalix_ID IS NULL OR l.Solsalix_ID = @Solsalix_ID)
ORDER BY l.Solsalix_ID, l.Lokac_ID;
