-- Stand-in for SQL Server: procedure sp_PostaviNabCKat (a-promcen with Konfig Promc_NabC 'D',
-- ObrPromCena.PostaviNabC): the purchase price of @sifra_art in the catalogue (KatArt.Nabavna) becomes
-- @nabavna.
UPDATE KatArt SET Nabavna = @nabavna WHERE Sifra_Art = @sifra_art;
