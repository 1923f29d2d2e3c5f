-- Stand-in for SQL Server: procedure sp_daj_potvrda_art_ser @Sifra_Art, @KontrSer, @PotvrdaBr OUTPUT,
-- @GarancBr OUTPUT (UnvForsSer; a-analvoz's vehicle row, "the statement of conformity", proposes
-- them): the confirmation and warranty numbers kept for the article and serial (PotvrdaArtSer), else
-- the vehicle's confirmation of conformity (Vozila.PotvrdaSoobr) and no warranty number.
SELECT COALESCE((SELECT PotvrdaBr FROM PotvrdaArtSer WHERE Sifra_Art = @Sifra_Art AND KontrSer = COALESCE(@KontrSer, '')),
                (SELECT PotvrdaSoobr FROM Vozila WHERE Sifra_Art = @Sifra_Art), '') AS PotvrdaBr,
       COALESCE((SELECT GarancBr FROM PotvrdaArtSer WHERE Sifra_Art = @Sifra_Art AND KontrSer = COALESCE(@KontrSer, '')), '') AS GarancBr;
