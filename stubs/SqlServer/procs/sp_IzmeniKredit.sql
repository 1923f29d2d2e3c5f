-- Stand-in for SQL Server: procedure sp_IzmeniKredit: a changed loan (a-kredit).
UPDATE Kredit SET Sifra_Kor = @Sifra_kor, Datum_Kredit = @Datum_Kredit, DatumPoc_Kredit = @DatumPoc_kredit, Broj_rati = @Broj_rati,
    VkupenProcQualerex = @VkupenProcQualerex, Nacin_presm = @Nacin_Presm, VkupnaGlavnica = @VkupnaGlavnica, VkupnaKamata = @VkupnaKamata,
    PlatenoVednas = @PlatenoVednas, Kurs = @Kurs, OpisKredit = @OpisKredit, Status_kredit = @Status_Kredit, Datum_Sud = @datum_sud,
    Tip_posl_Opomena = @Tip_Posl_Opomena, Datum_odzemeno = @Datum_Odzemeno, ProcQualerex = @ProcQualerex
WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER);
