-- Stand-in for SQL Server: procedure SP_ZacuvajWhmLokacija, a new location from the detail editor
-- (MaskWhmLokacija, BazaWhmLokacija: section, name, barcode, description, coordinates, flags).
INSERT INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Opis, Lokac_Aktiven,
    Lokac_X, Lokac_Y, Lokac_Z, Lokac_W, Lokac_DaliPovekeArt, Lokac_DaliPovekeLot, Lokac_Pick)
VALUES (@Sifra_Oe, @Lokac_ID, @Solsalix_ID, @Lokac_Ime, @Lokac_BarKod, @Lokac_Opis, @Lokac_Aktiven,
    @Lokac_X, @Lokac_Y, @Lokac_Z, @Lokac_W, @Lokac_DaliPovekeArt, @Lokac_DaliPovekeLot, @Lokac_Pick);
