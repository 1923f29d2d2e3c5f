-- Stand-in for SQL Server: procedure sp_DajSledenBrRabNal, the last work-order number of a cost unit
-- (below @DoBroj when given); BazaRabN.SledenBroj proposes the one after it.
-- @DaliPomosen is always 'N' from every caller (MaskRabN, MaskRabNServis, ObrAvtZapisnik, ObrOtvPovRabNal).
SELECT IFNULL(MAX(Broj_RabN), 0) AS Broj_RabN FROM RabNal
WHERE Sifra_oeRab = @Sifra_OERab AND (@DoBroj IS NULL OR Broj_RabN < @DoBroj);
