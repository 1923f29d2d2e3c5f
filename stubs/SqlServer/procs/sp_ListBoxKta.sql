-- Stand-in for SQL Server: procedure sp_ListBoxKta, the accounts of clients (DaliKupuv K) and of
-- suppliers (D) for the account lists of the client reports (PodgSpecKom*, PodgSpecOtvSta,
-- PodgSpecNenplPob*, PodgOtvDelZatv, PodgZaKompenz): code, name, and DaliKupuv, by which
-- PodgZaKompenz splits them into its buyers' and suppliers' lists.
SELECT Kto_Anal, ImeAnal, DaliKupuv FROM Anal WHERE DaliKupuv IN ('K', 'D') ORDER BY Kto_Anal;
