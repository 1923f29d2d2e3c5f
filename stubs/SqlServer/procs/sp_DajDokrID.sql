-- Stand-in for SQL Server: procedure sp_DajDokrID @Sifra_Oe, @Sifra_Dok, @Broj_Dok (MaskLPopis.DajDokrID,
-- a-lpopis "Prevzemi" for a unit that keeps lots): the ID of the unit's document of that type and
-- number, no row when there is none.
SELECT DokrID FROM Dokr WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
