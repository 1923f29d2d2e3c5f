-- Stand-in for SQL Server: procedure sp_PodigniWhmLokaciiZaOrged, the locations of the unit
-- @Sifra_Oe (BazaWhmLokacii: the grid of a-lokkonf).
SELECT Sifra_Oe, Lokac_Id, Solsalix_ID, Lokac_Ime, Lokac_BarKod AS Lokac_Barkod
FROM WhmLokacija WHERE Sifra_Oe = @Sifra_Oe ORDER BY Lokac_ID;
