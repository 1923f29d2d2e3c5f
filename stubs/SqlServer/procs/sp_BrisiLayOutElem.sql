-- Stand-in for SQL Server: procedure sp_BrisiLayOutElem @Sifra_LayOut, @Greska OUTPUT
-- (BazaLayOutElem.DodBrs): removes every unit of the layout before its units are saved again; @Greska 0.
DELETE FROM LayOutElem WHERE Sifra_LayOut = @Sifra_LayOut;
SELECT 0 AS Greska;
