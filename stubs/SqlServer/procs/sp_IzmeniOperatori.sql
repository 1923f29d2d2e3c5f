-- Stand-in for SQL Server: procedure sp_IzmeniOperatori, a changed operator (a-operatori, BazaOperatori).
UPDATE Operatori SET Ime_Oper = @Ime_Oper, Lozinka = @Lozinka, Login_Ime = @Login_Ime, Sifra_OE = @Sifra_Oe,
    Sifra_GrOper = COALESCE(@Sifra_GrOper, ''), MaxPopust = @MaxPopust, Sif_GrOrg = COALESCE(@Sif_GrOrg, ''), Aktiven = @Aktiven
WHERE Sifra_Oper = @Sifra_Oper;
