-- Stand-in for SQL Server: procedure rk_PodigniOperSoLozinka @Login_Ime, @Lozinka, @Sifra_Oper
-- OUTPUT, @Ime_Oper OUTPUT, @Sifra_OE OUTPUT, @MaxPopust OUTPUT (BazaOperatori.NajdiOperPoLogin,
-- the register's login). The active operator with this login name and password; none leaves the
-- outputs empty, and the register does not open.
SELECT CAST(Sifra_Oper AS INT) AS Sifra_Oper, Ime_Oper, Sifra_OE, MaxPopust FROM Operatori
WHERE Login_Ime = @Login_Ime AND Lozinka = @Lozinka AND COALESCE(Aktiven, 'D') <> 'N';
