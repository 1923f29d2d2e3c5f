-- Stand-in for SQL Server: procedure sp_PodigniBrDok @Sifra_oe, @Sifra_dok (BazaBrDok): the last
-- number of the documents of a unit and type, as kept in BrDok (raised as documents are stored,
-- set by a-sledenbrdok); the screens propose the next one. No row when there is none yet.
SELECT Sifra_OE, Sifra_Dok, Broj_Dok AS Broj_dok FROM BrDok WHERE Sifra_OE = @Sifra_oe AND Sifra_Dok = @Sifra_dok;
