-- Stand-in for SQL Server: procedure SP_BrNaracZaKup, how many orders of the type @Sifra_Nar the
-- client (and object) already has on @Datum: @Broj_Narac; @Greska 0.
SELECT COUNT(*) AS Broj_Narac, 0 AS Greska FROM Naracki
WHERE Sifra_Kup = @Sifra_Kup AND Sifra_nar = @Sifra_Nar AND date(Datum_nar) = date(@Datum)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj);
