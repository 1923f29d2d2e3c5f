-- Stand-in for SQL Server: procedure sp_ZacuvajWhmSekcijaSta, a new section from a row of the
-- a-sekkonf grid (BazaWhmSekcii.AzStavka).
INSERT INTO WhmSekcija (Sifra_Oe, Solsalix_ID, Solsalix_Ime, Solsalix_BarKod)
VALUES (@Sifra_Oe, @Solsalix_ID, @Solsalix_Ime, @Solsalix_BarKod);
