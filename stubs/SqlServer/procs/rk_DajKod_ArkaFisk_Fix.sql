-- Stand-in for SQL Server: procedure rk_DajKod_ArkaFisk_Fix (the Flink_ME fiscal driver's alternative
-- name for an article sold at a second price on one receipt, ArkaFisk.Najdi_Alt_PLU_Ime): as
-- rk_DajKod_ArkaFisk, the register code and name of article @Sifra_Art under the name @ImeArt (up to
-- 100 characters), a new name getting the next code in ArkaFisk.
INSERT OR IGNORE INTO ArkaFisk (Sifra_Art, ImeArt, Plu_Sifra, Plu_Ime)
SELECT @Sifra_Art, @ImeArt, CAST(IFNULL(MAX(CAST(Plu_Sifra AS INTEGER)), 0) + 1 AS TEXT), substr(@ImeArt, 1, 100) FROM ArkaFisk;
SELECT Plu_Sifra AS PLU_Sifra, Plu_Ime AS PLU_Ime FROM ArkaFisk WHERE Sifra_Art = @Sifra_Art AND ImeArt = @ImeArt;
