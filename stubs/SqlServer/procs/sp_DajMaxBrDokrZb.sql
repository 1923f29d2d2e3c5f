-- Stand-in for SQL Server: procedure sp_DajMaxBrDokrZb @Sifra_OE, @Sifra_Dok, @DoBroj, @Broj_Dok OUTPUT
-- (BazaDokrZb.SledenBroj): the highest stored collective invoice number of the unit and type (below
-- @DoBroj when given); the screen takes the next one.
SELECT COALESCE(MAX(Broj_Dok), 0) AS Broj_Dok FROM DokrZb
WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND (@DoBroj IS NULL OR Broj_Dok < @DoBroj);
