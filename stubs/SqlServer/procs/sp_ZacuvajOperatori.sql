-- Stand-in for SQL Server: procedure sp_ZacuvajOperatori, a new operator (a-operatori, BazaOperatori).
INSERT INTO Operatori (Sifra_Oper, Ime_Oper, Lozinka, Login_Ime, Sifra_OE, Sifra_GrOper, MaxPopust, Sif_GrOrg, Aktiven)
VALUES (@Sifra_Oper, @Ime_Oper, @Lozinka, @Login_Ime, @Sifra_Oe, COALESCE(@Sifra_GrOper, ''), @MaxPopust, COALESCE(@Sif_GrOrg, ''), @Aktiven);
