-- Stand-in for SQL Server: procedure SP_IzmeniNalozi @Sifra_Nal, @Broj_Nal, @Datum_nal,
-- @Sts_kniz, @VleguvaVoRekap (BazaNalozi, SrvGlk.PromeniDatNal): the journal's date and status.
UPDATE Nalozi SET Datum_Nal = @Datum_nal, Sts_Kniz = COALESCE(NULLIF(@Sts_kniz, ''), Sts_Kniz), VleguvaVoRekap = COALESCE(@VleguvaVoRekap, VleguvaVoRekap)
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal = CAST(@Broj_Nal AS INTEGER);
