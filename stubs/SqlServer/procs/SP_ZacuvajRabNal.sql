-- Stand-in for SQL Server: procedure SP_ZacuvajRabNal, a new work order's header (BazaRabN.ParamOpst).
-- A number already taken in the cost unit gets the next free one. Answers @RabNalID and @Broj_RabN.
INSERT INTO RabNal (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Datum_Dog, Datum_Rok, Opis, Alt_BrojRN, Dogovor, Sifra_Kup, Zabel, Sifra_OePrim,
    Dat_Ocek_Zatv, Pomosen, Sema_Fix, Sema_Surov_Gotov, Datum_Poc_Proiz, Datum_Kr_Proiz, Stat_RabNal, Opis_RabN,
    Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Potros_EdVreme, Proc_Skart_Plan, Sifra_Rab,
    Garancija, PonudaBr, ImeKlient, Tip_RabNal, ImaDDV, FixTrosoci, Pom_Km, Broj_Proekt, TekstPosle, Sifra_Kor,
    Sifra_Art_Sur, Lot, LotOdBrojRabNal, Sifra_Proiz, Datum_Poc_Serv, Datum_Izdav, Sifra_Rab_2, Tip_Operacija,
    AltSerBr1, AltSerBr2, RNPpole1, RNPpole2, RNPpole3, RNPpole4, RNPpole5, RNPpole6, RNPpole7, RNPpole8,
    RNPpole9, RNPpole10, RNStikl1, RNStikl2, RNStikl3, RNStikl4, RNStikl5, RNStikl6, RNStikl7, RNStikl8,
    RNStikl9, RNStikl10, Sifra_OePolu, Sifra_PProces, Sifra_Linija, PlanBrivalinLinija)
SELECT @Sifra_oeRab, CASE WHEN EXISTS (SELECT 1 FROM RabNal WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN)
        THEN (SELECT MAX(Broj_RabN) + 1 FROM RabNal WHERE Sifra_oeRab = @Sifra_oeRab) ELSE @Broj_RabN END,
    @Datum_Otv, @Datum_Zatv, @Datum_Dog, @Datum_Rok, @Opis, @Alt_BrojRN, @Dogovor, @Sifra_Kup, @Zabel, @Sifra_OePrim,
    @Dat_Ocek_Zatv, @Pomosen, @Sema_Fix, @Sema_Surov_Gotov, @Datum_Poc_Proiz, @Datum_Kr_Proiz, @Stat_RabNal, @Opis_RabN,
    @Kolic_Energ_Aktuel, @Kolic_Energ_Alt_Aktuel, @Kolic_Skart_Aktuel, @Potros_EdVreme, @Proc_Skart_Plan, @Sifra_Rab,
    @Garancija, @PonudaBr, @ImeKlient, @Tip_RabNal, @ImaDDV, @FixTrosoci, @Pom_Km, @Broj_Proekt, @Tekstposle, @Sifra_Kor,
    @Sifra_Art_Sur, @Lot, @LotOdBrojRabNal, @Sifra_Proiz, @Datum_Poc_Serv, @Datum_Izdav, @Sifra_Rab_2, @Tip_Operacija,
    @AltSerBr1, @AltSerBr2, @RNPpole1, @RNPpole2, @RNPpole3, @RNPpole4, @RNPpole5, @RNPpole6, @RNPpole7, @RNPpole8,
    @RNPpole9, @RNPpole10, @RNStikl1, @RNStikl2, @RNStikl3, @RNStikl4, @RNStikl5, @RNStikl6, @RNStikl7, @RNStikl8,
    @RNStikl9, @RNStikl10, @Sifra_OePolu, @Sifra_PProces, @Sifra_Linija, @PlanBrivalinLinija;
SELECT RabNalID, Broj_RabN FROM RabNal WHERE RabNalID = last_insert_rowid();
