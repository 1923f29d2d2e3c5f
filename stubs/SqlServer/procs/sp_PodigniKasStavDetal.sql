-- Stand-in for SQL Server: procedure sp_PodigniKasStavDetal @KStaID (BazaKasStav): the entry's
-- split over accounts with the accounts' names.
SELECT d.Kto_Anal, COALESCE(n.ImeAnal, '') AS ImeAnal, d.Rbr, d.Iznos, d.Opis
FROM KasStavDetal d LEFT JOIN Anal n ON n.Kto_Anal = d.Kto_Anal WHERE d.KStaID = @KStaID ORDER BY d.Rbr;
