-- Stand-in for SQL Server: procedure sp_DajMaxBrDok @Sifra_Nal, @P_I, @TipBlag, @DoBroj, @Broj_Dok OUTPUT
-- (BazaKasStav.SledenBroj): the highest number of the cash or bank entries of the kind (and of the
-- kind of cash desk @TipBlag, sent with Konfig kasstavso4kluca D; below @DoBroj when given); the
-- screen proposes the next one.
SELECT COALESCE(MAX(Broj_Dok), 0) AS Broj_Dok FROM KasStav
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND P_I = @P_I AND (@DoBroj IS NULL OR Broj_Dok < @DoBroj)
  AND (@TipBlag IS NULL OR IFNULL(TipBlag, '') = @TipBlag);
