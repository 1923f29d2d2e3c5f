-- Stand-in for SQL Server: procedure SP_IzmeniRabNal_Zap (BazaZapPrerab.ParamOpst: a-zprerab with
-- Konfig rabnal_gen_zap D, a stored processing record saved again): the typed header replaces that of
-- RabNal_Zap's record @Sifra_oeRab / @Broj_RabN.
UPDATE RabNal_Zap SET Datum_Otv = @Datum_Otv, Datum_Zatv = @Datum_Zatv, Datum_Dog = @Datum_Dog, Datum_Rok = @Datum_Rok,
    Opis = @Opis, Alt_BrojRN = @Alt_BrojRN, Dogovor = @Dogovor, Sifra_Kup = @Sifra_Kup, Zabel = @Zabel,
    Sifra_OePrim = @Sifra_OePrim, Pomosen = @Pomosen, BrGotovi = @BrGotovi, Sema_Fix = @Sema_Fix,
    Sema_Surov_Gotov = @Sema_Surov_Gotov, Lot = @Lot
WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN;
