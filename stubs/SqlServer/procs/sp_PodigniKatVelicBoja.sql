-- Stand-in for SQL Server: procedure sp_PodigniKatVelicBoja @Sifra_Art (BazaArtikl, a-katart with
-- Konfig daliboivel D): the article's size scale and forced sizes and colours (KatVelicBoja).
SELECT Sifra_VelSkala, ForsVelic, ForsBoi FROM KatVelicBoja WHERE Sifra_Art = @Sifra_Art;
