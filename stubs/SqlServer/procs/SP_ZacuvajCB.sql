-- Stand-in for SQL Server: procedure SP_ZacuvajCB (BazaCBroevi, a-cbroevi): a new customs tariff number.
INSERT INTO CBroevi (CarBroj, Ime, Ime2, Stapka, SpecProc) VALUES (@CarBroj, @Ime, @Ime2, @Stapka, @SpecProc);
