-- Stand-in for SQL Server: procedure sp_ZacuvajMagStavr, one warehouse item (lot, packages) of the
-- material document @DokrId (BazaMagStavr.UnvZacuvajMagStavr): the parameters as sent. @ProvKolic 'D'
-- (write only what the stock allows, with outputs @Zapisav and @Zapis_Kolic) never comes: the status and
-- location changes (ObrPromStatusWHM, ObrPromLokacStsVaga) call it with the check off ('N', not sent).
INSERT INTO MagStavr (DokrID, Rbr, Sifra_Oe, VlIzl, Sifra_Art, Kolic, Paketi, SpecOzn, LotBr, Sifra_KatStatus,
    Lokacija, Sifra_KatPak, RokRed, AltSerBr, WHMSys, Sifra_Oe_WHM, Sifra_Oper, NarID, LokacPrima, SSCC_Oznaka)
VALUES (@DokrId, @Rbr, @Sifra_Oe, @VlIzl, @Sifra_Art, @Kolic, @Paketi, @SpecOzn, @LotBr, @Sifra_KatStatus,
    @Lokacija, @Sifra_KatPak, @RokRed, @AltSerBr, @WHMSys, @Sifra_oe_Whm, @Sifra_Oper, @NarID, @LokacPrima, @SSCC_Oznaka);
