-- Stand-in for SQL Server: procedure sp_set_potvrda_art_ser @Sifra_Art, @KontrSer, @PotvrdaBr, @GarancBr
-- (UnvForsSer; the statement of conformity keeps what it was printed with): the confirmation and
-- warranty numbers of the article and serial (PotvrdaArtSer), replacing earlier ones.
INSERT OR REPLACE INTO PotvrdaArtSer (Sifra_Art, KontrSer, PotvrdaBr, GarancBr)
VALUES (@Sifra_Art, COALESCE(@KontrSer, ''), @PotvrdaBr, @GarancBr);
