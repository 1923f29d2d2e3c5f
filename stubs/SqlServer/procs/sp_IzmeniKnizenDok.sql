-- Stand-in for SQL Server: procedure sp_IzmeniKnizenDok @Sifra_OE, @Sifra_Dok, @Broj_Dok,
-- @Sifra_Prim, @Identif_Br, @Ispratnica, @Sifra_Kup, @Sifra_Obj, @Datum_Dok, @Rok, @Sifra_Pat, @Kto,
-- @Toc200, @Sifra_Nivo, @DaliAvtKont, @Sifra_Mest (ObrPromKnizDok, a-promkniz): corrects the header
-- of a goods document already posted, its items' client and day, and its client's financial
-- document (the same unit, type and number in ANFINDOK).
UPDATE Dokr SET Sifra_Prim = @Sifra_Prim, Identif_Br = @Identif_Br, Ispratnica = @Ispratnica, Sifra_Kup = @Sifra_Kup,
    Sifra_Obj = @Sifra_Obj, Datum_dok = @Datum_Dok, Rok = @Rok, Sifra_Pat = @Sifra_Pat, Kto = @Kto, Toc200 = @Toc200,
    Sifra_Nivo = @Sifra_Nivo, Sifra_Mest = COALESCE(@Sifra_Mest, Sifra_Mest)
WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
UPDATE Stavr SET Sifra_Kup = @Sifra_Kup, Datum_Dok = @Datum_Dok
WHERE DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok);
UPDATE ANFINDOK SET Sifra_Kup = @Sifra_Kup, Datum_Dok = @Datum_Dok, Rok = @Rok, BrojDok = @Identif_Br, Sifra_Pat = @Sifra_Pat
WHERE Sifra_OE = @Sifra_OE AND Sifra_Dok = @Sifra_Dok AND Broj_Dok = @Broj_Dok;
