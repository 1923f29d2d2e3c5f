-- Stand-in for SQL Server: procedure SP_ZacuvajNalozi @Sifra_Nal, @Broj_Nal, @Datum_nal,
-- @Sts_kniz, @VleguvaVoRekap (BazaNalozi, SrvGlk.KreirajNalog): a new journal; BrNal keeps the
-- highest number of its type.
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal, Sts_Kniz, VleguvaVoRekap)
VALUES (CAST(@Sifra_Nal AS INTEGER), CAST(@Broj_Nal AS INTEGER), @Datum_nal, COALESCE(NULLIF(@Sts_kniz, ''), 'N'), COALESCE(@VleguvaVoRekap, ''));
INSERT INTO BrNal (Sifra_Nal, Broj_Nal) SELECT CAST(@Sifra_Nal AS INTEGER), 0
WHERE NOT EXISTS (SELECT 1 FROM BrNal WHERE CAST(Sifra_Nal AS INTEGER) = CAST(@Sifra_Nal AS INTEGER));
UPDATE BrNal SET Broj_Nal = CAST(@Broj_Nal AS INTEGER)
WHERE CAST(Sifra_Nal AS INTEGER) = CAST(@Sifra_Nal AS INTEGER) AND CAST(Broj_Nal AS INTEGER) < CAST(@Broj_Nal AS INTEGER);
