-- Stand-in for SQL Server: procedure sp_PodigniWhmSekcija, one section (BazaWhmSekcija.Smesti; the
-- existence check of BazaWhmSekcii.AzStavka).
SELECT * FROM WhmSekcija WHERE Sifra_Oe = @Sifra_Oe AND Solsalix_ID = @Solsalix_ID;
