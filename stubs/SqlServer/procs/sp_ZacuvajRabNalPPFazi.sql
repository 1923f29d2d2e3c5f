-- Stand-in for SQL Server: procedure sp_ZacuvajRabNalPPFazi, a new entry of a work order's phase
-- (a-rabnal-pp-fazi, BazaRabNalPPFazi).
INSERT INTO RabNalPPFazi (RabNalID, Sifra_Oe, Sifra_PProces, Sifra_PFaza, RbrFaza, Datum_Dok, Stornirana, Sifra_Art, Kolic, Alt_Kolic,
    CenaNeto, LotBr, Vodecki, OpisRNPPfaza)
VALUES (@RabNalID, @Sifra_Oe, @Sifra_PProces, @Sifra_PFaza, @RbrFaza, date(@Datum_Dok) || ' 00:00:00', @Stornirana, @Sifra_Art, @Kolic, @Alt_Kolic,
    @CenaNeto, @LotBr, @Vodecki, @OpisRNPPfaza);
