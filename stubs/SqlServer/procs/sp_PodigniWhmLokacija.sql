-- Stand-in for SQL Server: procedure sp_PodigniWhmLokacija, one location (BazaWhmLokacija.Smesti;
-- the existence check of BazaWhmLokacii.AzStavka).
SELECT * FROM WhmLokacija WHERE Sifra_Oe = @Sifra_Oe AND Lokac_ID = @Lokac_ID;
