-- Stand-in for SQL Server: procedure SP_IzmeniFiskProm: changes a register's fiscal turnover of a day.
UPDATE FiskProm SET Tar1 = @Tar1, Tar2 = @Tar2, Tar0 = @Tar0, Gotovina = @Gotovina, Cek = @Cek, Kredit = @Kredit, POsn1 = @POsn1,
    POsn2 = @POsn2, Br_Smetki = @Br_smetki, Linii = @Linii, Promet = @Promet, Predadeno = @Predadeno, Pocetno = @Pocetno,
    OstVoKasa = @OstVoKasa, Dr_Izlezi = @Dr_Izlezi, Danok1 = @Danok1, Danok2 = @Danok2
WHERE Sifra_OE = @Sifra_OE AND date(Datum_Dok) = date(@Datum_Dok) AND BrKasa = @BrKasa;
