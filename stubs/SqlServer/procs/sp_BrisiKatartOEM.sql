-- Stand-in for SQL Server: procedure sp_BrisiKatartOEM @Sifra_Art (BazaArtikl, a-katart with Konfig
-- oemdali D: before the grid's numbers are stored again, and with the article's delete): the
-- article's makers' numbers go.
DELETE FROM KatartOEM WHERE Sifra_Art = @Sifra_Art;
