-- Stand-in for SQL Server: procedure sp_ZacuvajKomintPat, one client (and object) given to a
-- salesman (a-komintpat).
INSERT INTO KomintPat (Sifra_Pat, Sifra_Kup, Sifra_Obj) VALUES (rtrim(@Sifra_Pat), rtrim(@Sifra_Kup), @Sifra_Obj);
