-- Stand-in for SQL Server: procedure SP_ZacuvajFiskProm: a register's new fiscal turnover of a day
-- (BazaFiskProm.ParamOpst, @RacenVnes D: entered by hand or by a-raskn).
INSERT INTO FiskProm (Sifra_OE, Datum_Dok, BrKasa, Tar1, Tar2, Tar0, Gotovina, Cek, Kredit, POsn1, POsn2, Br_Smetki, Linii,
    Promet, Predadeno, Pocetno, OstVoKasa, Dr_Izlezi, Danok1, Danok2, RacenVnes)
VALUES (@Sifra_OE, date(@Datum_Dok), @BrKasa, @Tar1, @Tar2, @Tar0, @Gotovina, @Cek, @Kredit, @POsn1, @POsn2, @Br_smetki, @Linii,
    @Promet, @Predadeno, @Pocetno, @OstVoKasa, @Dr_Izlezi, @Danok1, @Danok2, @RacenVnes);
