-- Stand-in for SQL Server: procedure SP_ZacuvajRabNal_Zap (BazaZapPrerab.ParamOpst: a-zprerab with
-- Konfig rabnal_gen_zap D, a new processing record under the general work order picked on opening):
-- stores the typed header in RabNal_Zap; a number already taken in the unit gets the next free one.
-- Answers @RabNalID and @Broj_RabN.
INSERT INTO RabNal_Zap (Sifra_oeRab, Broj_RabN, Datum_Otv, Datum_Zatv, Datum_Dog, Datum_Rok, Opis, Alt_BrojRN, Dogovor,
    Sifra_Kup, Zabel, Sifra_OePrim, Pomosen, BrGotovi, Sema_Fix, Sema_Surov_Gotov, Lot)
SELECT @Sifra_oeRab, CASE WHEN EXISTS (SELECT 1 FROM RabNal_Zap WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN)
        THEN (SELECT MAX(Broj_RabN) + 1 FROM RabNal_Zap WHERE Sifra_oeRab = @Sifra_oeRab) ELSE @Broj_RabN END,
    @Datum_Otv, @Datum_Zatv, @Datum_Dog, @Datum_Rok, @Opis, @Alt_BrojRN, @Dogovor,
    @Sifra_Kup, @Zabel, @Sifra_OePrim, @Pomosen, @BrGotovi, @Sema_Fix, @Sema_Surov_Gotov, @Lot;
SELECT RabNalID, Broj_RabN FROM RabNal_Zap WHERE RabNalID = last_insert_rowid();
