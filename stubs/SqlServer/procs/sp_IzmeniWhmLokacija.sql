-- Stand-in for SQL Server: procedure sp_IzmeniWhmLokacija, a location changed in the detail editor
-- (MaskWhmLokacija, BazaWhmLokacija).
UPDATE WhmLokacija SET Solsalix_ID = @Solsalix_ID, Lokac_Ime = @Lokac_Ime, Lokac_BarKod = @Lokac_BarKod,
    Lokac_Opis = @Lokac_Opis, Lokac_Aktiven = @Lokac_Aktiven, Lokac_X = @Lokac_X, Lokac_Y = @Lokac_Y, Lokac_Z = @Lokac_Z,
    Lokac_W = @Lokac_W, Lokac_DaliPovekeArt = @Lokac_DaliPovekeArt, Lokac_DaliPovekeLot = @Lokac_DaliPovekeLot, Lokac_Pick = @Lokac_Pick
WHERE Sifra_Oe = @Sifra_Oe AND Lokac_ID = @Lokac_ID;
