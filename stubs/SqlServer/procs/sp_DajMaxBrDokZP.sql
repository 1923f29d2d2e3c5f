-- Stand-in for SQL Server: procedure sp_DajMaxBrDokZP, the last processing record's number of a cost unit
-- (a-zprerab: the records are work orders, RabNal; below @DoBroj when given); BazaZapPrerab.SledenBroj
-- proposes the one after it. Answers @Broj_Dok.
-- @Pomosen is always 'N': the menu opens the record screen only as not auxiliary (MeniAktSite.ZapisPrerab),
-- and MaskMagZapPrerab is opened by no menu code.
SELECT IFNULL(MAX(Broj_RabN), 0) AS Broj_Dok FROM RabNal
WHERE Sifra_oeRab = CAST(@Sifra_OETros AS INTEGER) AND (@DoBroj IS NULL OR Broj_RabN < @DoBroj);
