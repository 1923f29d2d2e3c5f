-- Stand-in for SQL Server: procedure sp_ZacuvajPlanBudzetSta, one amount of a budget plan: a code
-- (division, account or account group) and month.
INSERT INTO PlanBudzetSta (KojSifr, Godina, Rbr, Sifra, Mesec, Iznos) VALUES (@KojSifr, @Godina, @Rbr, @Sifra, @Mesec, @Iznos);
