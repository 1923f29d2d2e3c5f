-- Stand-in for SQL Server: procedure SP_IzmeniTrosokMesto (a-trosokmesto): a cost centre changed.
UPDATE TrosokMesto SET ImeTrosM = @ImeTrosM, Sifra_OE = CAST(@Sifra_OE AS INTEGER), Kapacitet = @Kapacitet, EdMera = @EdMera,
    Vid = @Vid, Navodnuvanje = @Navodnuvanje
WHERE Sifra_TrosM = @Sifra_TrosM;
