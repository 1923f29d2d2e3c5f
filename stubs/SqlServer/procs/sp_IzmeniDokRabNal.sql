-- Stand-in for SQL Server: procedure sp_IzmeniDokRabNal, ties a changed requisition (a-treb-proiz,
-- Tip_RabStav T) or receipt (a-priem-proiz, P) to its work order (BazaDokRabNal.ParamOpst).
INSERT OR REPLACE INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav, Grupa_DokRab, Opis, Sifra_Rab, Sifra_Mas,
    Sifra_Smena, Kolic_Topli, PoluprDali, RabnalID_Zap, CasRabLinija, Sifra_PFaza)
VALUES (@DokrID, @RabNalID, @Sifra_Oe, @Datum_Dok, @Tip_RabStav, @Grupa_DokRab, @Opis, @Sifra_Rab, @Sifra_Mas,
    @Sifra_Smena, @Kolic_Topli, @PoluprDali, @RabnalID_Zap, @CasRabLinija, @Sifra_PFaza);
