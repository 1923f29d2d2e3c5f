-- Stand-in for SQL Server: procedure sp_ZacuvajWhmLokacijaSta, a new location from a row of the
-- a-lokkonf grid (BazaWhmLokacii.AzStavka).
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod)
VALUES (@Sifra_Oe, @Lokac_ID, @Solsalix_Id, @Lokac_Ime, @Lokac_BarKod);
