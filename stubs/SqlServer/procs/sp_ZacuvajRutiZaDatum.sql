-- Stand-in for SQL Server: procedure sp_ZacuvajRutiZaDatum, one client row of a salesman's route for a
-- day (a-rutizadatum).
INSERT INTO RutiZaDatum (Sifra_Pat, Datum, Rbr, Sifra_Kup, Sifra_Obj)
VALUES (rtrim(@Sifra_Pat), date(@Datum), CAST(@Rbr AS INTEGER), rtrim(@Sifra_Kup), @Sifra_Obj);
