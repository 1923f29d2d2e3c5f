-- Stand-in for SQL Server: procedure sp_ZacuvajGstAnDiv @GstID, @AnID, @Sifra_Div, @Dolzi, @Pobaruva,
-- @DokrID, @Sifra_TrosM (BazaGStav.ZacuvajProveriGstav under divisions D/T), @Sifra_TrosV, @Sifra_4Tros
-- (BazaTenokGstAnDiv, a-gknal): the part of a posting that falls on a division and cost centre,
-- kind of cost and fourth cost split (sp_PodigniGstAnDiv reads them back).
-- @DokrID: the posting's document, which GstAnDiv does not keep (its GStID leads to it).
INSERT INTO GstAnDiv (GStID, AnID, Sifra_Div, Dolzi, Pobaruva, Sifra_TrosM, Sifra_TrosV, Sifra_4Tros)
VALUES (@GstID, @AnID, CAST(@Sifra_Div AS INTEGER), COALESCE(@Dolzi, 0), COALESCE(@Pobaruva, 0), CAST(@Sifra_TrosM AS INTEGER),
    CAST(@Sifra_TrosV AS INTEGER), CAST(@Sifra_4Tros AS INTEGER));
