-- Stand-in for SQL Server: procedure sp_BrisiKatVelicBoja @Sifra_Art (BazaArtikl, a-katart with Konfig
-- daliboivel D: before the article's size and colour settings are stored again, and with its delete).
DELETE FROM KatVelicBoja WHERE Sifra_Art = @Sifra_Art;
