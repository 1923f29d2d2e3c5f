-- Stand-in for SQL Server: procedure sp_PreglAnal @Klasa, @DelSifKto (IzvMatic.PregAnal, a-pregkto):
-- the stored analytic accounts of the class @Klasa (their first digit) whose code matches
-- @DelSifKto (a LIKE pattern, % for the user's *), either filter NULL for all, by code.
SELECT a.Kto_Anal, a.ImeAnal, a.Kto_Sint, a.DaliOrg, a.DaliKupuv, a.DaliDev
FROM Anal a
WHERE (@Klasa IS NULL OR substr(a.Kto_Anal, 1, 1) = @Klasa) AND (@DelSifKto IS NULL OR a.Kto_Anal LIKE @DelSifKto)
ORDER BY a.Kto_Anal;
