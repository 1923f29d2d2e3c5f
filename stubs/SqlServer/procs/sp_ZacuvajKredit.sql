-- Stand-in for SQL Server: procedure sp_ZacuvajKredit: a new loan (a-kredit) under the number the screen proposed.
INSERT INTO Kredit (Sifra_oe, Broj_kredit, Sifra_Kor, Datum_Kredit, DatumPoc_Kredit, Broj_rati, VkupenProcQualerex, Nacin_presm,
    VkupnaGlavnica, VkupnaKamata, PlatenoVednas, Kurs, OpisKredit, Status_kredit, Datum_Sud, Tip_posl_Opomena, Datum_odzemeno, ProcQualerex)
VALUES (CAST(@Sifra_oe AS INTEGER), CAST(@Broj_kredit AS INTEGER), @Sifra_kor, @Datum_Kredit, @DatumPoc_kredit, @Broj_rati, @VkupenProcQualerex, @Nacin_Presm,
    @VkupnaGlavnica, @VkupnaKamata, @PlatenoVednas, @Kurs, @OpisKredit, @Status_Kredit, @datum_sud, @Tip_Posl_Opomena, @Datum_Odzemeno, @ProcQualerex);
