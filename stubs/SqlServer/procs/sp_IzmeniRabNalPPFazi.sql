-- Stand-in for SQL Server: procedure sp_IzmeniRabNalPPFazi, a work order's phase entry changed
-- (a-rabnal-pp-fazi, BazaRabNalPPFazi), found by its four key values.
UPDATE RabNalPPFazi SET RbrFaza = @RbrFaza, Datum_Dok = date(@Datum_Dok) || ' 00:00:00', Stornirana = @Stornirana, Sifra_Art = @Sifra_Art,
    Kolic = @Kolic, Alt_Kolic = @Alt_Kolic, CenaNeto = @CenaNeto, LotBr = @LotBr, Vodecki = @Vodecki, OpisRNPPfaza = @OpisRNPPfaza
WHERE RabNalID = @RabNalID AND Sifra_Oe = @Sifra_Oe AND Sifra_PProces = @Sifra_PProces AND Sifra_PFaza = @Sifra_PFaza;
