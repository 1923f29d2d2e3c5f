-- Stand-in for SQL Server: procedure sp_PodigniKatartOEM @Sifra_Art (BazaArtikl, a-katart with
-- Konfig oemdali D): the article's makers' numbers in their order.
SELECT Sifra_Art, OEMBroj, OpisOEM, RbrOEM FROM KatartOEM WHERE Sifra_Art = @Sifra_Art ORDER BY RbrOEM;
