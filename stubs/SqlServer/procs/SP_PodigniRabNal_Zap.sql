-- Stand-in for SQL Server: procedure SP_PodigniRabNal_Zap (BazaZapPrerab.ParamPodigni: a-zprerab with
-- Konfig rabnal_gen_zap D, a processing record typed by unit and number): its header from RabNal_Zap
-- by @Sifra_oeRab and @Broj_RabN, the texts BazaZapPrerab.Smesti reads as strings '' when empty.
SELECT RabNalID, Sifra_oeRab, Broj_RabN, IFNULL(Opis, '') AS Opis, IFNULL(Zabel, '') AS Zabel,
    IFNULL(Sifra_OePrim, '') AS Sifra_OePrim, IFNULL(Alt_BrojRN, '') AS Alt_BrojRN, IFNULL(Dogovor, '') AS Dogovor,
    IFNULL(Sifra_Kup, '') AS Sifra_Kup, Datum_Otv, Datum_Zatv, Datum_Dog, Datum_Rok, IFNULL(BrGotovi, 0) AS BrGotovi,
    IFNULL(Lot, '') AS Lot, Pomosen, Sema_Fix, Sema_Surov_Gotov
FROM RabNal_Zap WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN;
