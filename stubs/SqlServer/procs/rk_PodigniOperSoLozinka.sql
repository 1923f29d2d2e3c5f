-- Stand-in for SQL Server: procedure rk_PodigniOperSoLozinka @Login_Ime, @Lozinka, @Sifra_Oper
-- OUTPUT, @Ime_Oper OUTPUT, @Sifra_OE OUTPUT, @MaxPopust OUTPUT (BazaOperatori.NajdiOperPoLogin,
-- the register's login). The active operator with this login name and password; return status 1
-- when there is none, and the register does not open.
SELECT CAST(o.Sifra_Oper AS INT) AS Sifra_Oper, o.Ime_Oper, o.Sifra_OE, o.MaxPopust,
       CASE WHEN o.Sifra_Oper IS NULL THEN 1 ELSE 0 END AS RETURN_VALUE
FROM (SELECT 1) LEFT JOIN Operatori o
  ON o.Login_Ime = @Login_Ime AND o.Lozinka = @Lozinka AND COALESCE(o.Aktiven, 'D') <> 'N';
