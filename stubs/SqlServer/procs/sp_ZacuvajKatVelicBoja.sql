-- Stand-in for SQL Server: procedure sp_ZacuvajKatVelicBoja @Sifra_Art, @Sifra_VelSkala, @ForsVelic,
-- @ForsBoi (BazaArtikl, a-katart with Konfig daliboivel D): the article's size scale and whether its
-- sizes and colours are forced, as typed.
INSERT OR REPLACE INTO KatVelicBoja (Sifra_Art, Sifra_VelSkala, ForsVelic, ForsBoi) VALUES (@Sifra_Art, @Sifra_VelSkala, @ForsVelic, @ForsBoi);
