-- Stand-in for SQL Server: procedure SP_IzmeniCB (BazaCBroevi, a-cbroevi): a changed customs tariff number.
UPDATE CBroevi SET Ime = @Ime, Ime2 = @Ime2, Stapka = @Stapka, SpecProc = @SpecProc WHERE CarBroj = @CarBroj;
