-- Stand-in for SQL Server: procedure sp_DajMaxBrDokZP_Zap (BazaZapPrerab.SledenBroj: a-zprerab with
-- Konfig rabnal_gen_zap D proposes the number after it): the last processing record's number of unit
-- @Sifra_OETros in RabNal_Zap (below @DoBroj when given). Answers @Broj_Dok.
SELECT IFNULL(MAX(Broj_RabN), 0) AS Broj_Dok FROM RabNal_Zap
WHERE Sifra_oeRab = CAST(@Sifra_OETros AS INTEGER) AND (@DoBroj IS NULL OR Broj_RabN < @DoBroj);
