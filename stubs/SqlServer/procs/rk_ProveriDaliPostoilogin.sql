-- Stand-in for SQL Server: procedure rk_ProveriDaliPostoilogin @Login_Ime, @Sifra_Oper OUTPUT
-- (BazaOperatori.DaliPostoiLogin, a-operatori's login field): the operator who already has this
-- login name; return status 0 when there is one, 1 when the name is free.
SELECT CAST(o.Sifra_Oper AS INT) AS Sifra_Oper, CASE WHEN o.Sifra_Oper IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN Operatori o ON o.Login_Ime = @Login_Ime;
