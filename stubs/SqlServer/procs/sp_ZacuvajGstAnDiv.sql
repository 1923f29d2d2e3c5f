-- Stand-in for SQL Server: procedure sp_ZacuvajGstAnDiv @GstID, @AnID, @Sifra_Div, @Dolzi, @Pobaruva,
-- @DokrID, @Sifra_TrosM (BazaGStav.ZacuvajProveriGstav under divisions D/T): the part of a posting
-- that falls on a division and cost centre.
INSERT INTO GstAnDiv (GStID, AnID, Sifra_Div, Dolzi, Pobaruva, Sifra_TrosM)
VALUES (@GstID, @AnID, CAST(@Sifra_Div AS INTEGER), COALESCE(@Dolzi, 0), COALESCE(@Pobaruva, 0), CAST(@Sifra_TrosM AS INTEGER));
