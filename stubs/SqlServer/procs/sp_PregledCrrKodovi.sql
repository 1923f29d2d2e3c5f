-- Stand-in for SQL Server: procedure sp_PregledCrrKodovi @Tip_Crr, @Nivo_Crr (IzvMatic.PregCrrKodovi,
-- a-pregcrrkodovi): the stored CRR codes of the type and level given (NULL for any), by code.
SELECT Sifra_Crr, ImeCrr, Tip_Crr, Nivo_Crr
FROM CRRKodovi
WHERE (@Tip_Crr IS NULL OR Tip_Crr = @Tip_Crr) AND (@Nivo_Crr IS NULL OR Nivo_Crr = @Nivo_Crr)
ORDER BY Sifra_Crr;
