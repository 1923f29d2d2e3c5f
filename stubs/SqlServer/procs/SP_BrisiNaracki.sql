-- Stand-in for SQL Server: procedure SP_BrisiNaracki, deletes an order (unit, type, number) with its items.
DELETE FROM StaNaracki WHERE NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar AND Broj_nar = @Broj_nar);
DELETE FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar AND Broj_nar = @Broj_nar;
