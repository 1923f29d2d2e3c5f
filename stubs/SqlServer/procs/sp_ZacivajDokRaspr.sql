-- Stand-in for SQL Server: procedure sp_ZacivajDokRaspr @DokrId, @Sifra_Div, @Sifra_TrosM, @Kolicina,
-- @BrMarkica (BazaDokr.ZacuvajDokRasprStavki, Konfig zemjod D): one distribution row of the
-- document, its quantity on a division (and cost centre).
INSERT INTO DokRaspr (DokrID, Sifra_Div, Sifra_TrosM, Kolicina, BrMarkica)
VALUES (@DokrId, CAST(@Sifra_Div AS INTEGER), CAST(@Sifra_TrosM AS INTEGER), COALESCE(@Kolicina, 0), @BrMarkica);
