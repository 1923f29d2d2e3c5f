-- Stand-in for SQL Server: procedure sp_BrisiStaNarac, deletes every item of an order (unit, type,
-- number) before a change writes them again; @Greska 0.
DELETE FROM StaNaracki WHERE NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = @Sifra_oe AND Sifra_nar = @Sifra_nar AND Broj_nar = @Broj_nar);
SELECT 0 AS Greska;
