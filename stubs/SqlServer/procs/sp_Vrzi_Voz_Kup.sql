-- Stand-in for SQL Server: procedure sp_Vrzi_Voz_Kup @Sifra_Art, @Sifra_Kup (SrvAvto; a-matdok with
-- Konfig autoauto D: the vehicles sold on a document of type 1 become the buyer's): the vehicle's owner
-- (Vozila.Sifra_Kup); an article that is no vehicle is left alone.
UPDATE Vozila SET Sifra_Kup = @Sifra_Kup WHERE Sifra_Art = @Sifra_Art;
