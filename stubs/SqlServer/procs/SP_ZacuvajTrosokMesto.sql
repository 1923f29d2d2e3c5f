-- Stand-in for SQL Server: procedure SP_ZacuvajTrosokMesto (BazaTrosokMesto, a-trosokmesto): a new cost
-- centre with its unit, capacity, unit of measure, kind and irrigation.
INSERT INTO TrosokMesto (Sifra_TrosM, ImeTrosM, Sifra_OE, Kapacitet, EdMera, Vid, Navodnuvanje)
VALUES (@Sifra_TrosM, @ImeTrosM, CAST(@Sifra_OE AS INTEGER), @Kapacitet, @EdMera, @Vid, @Navodnuvanje);
