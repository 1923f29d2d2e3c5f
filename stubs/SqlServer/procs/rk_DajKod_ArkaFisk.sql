-- Stand-in for SQL Server: procedure rk_DajKod_ArkaFisk (the Flink_ME fiscal driver's sale line,
-- ArkaFisk.Najdi_PLU_Ime, FiskDrivFlinkME): the register code and name of article @Sifra_art under the
-- name @ImeArt; the first time an article comes under a name it gets the next code (the highest code
-- in ArkaFisk plus one) and the name cut to 50 characters, kept in ArkaFisk.
INSERT OR IGNORE INTO ArkaFisk (Sifra_Art, ImeArt, Plu_Sifra, Plu_Ime)
SELECT @Sifra_art, @ImeArt, CAST(IFNULL(MAX(CAST(Plu_Sifra AS INTEGER)), 0) + 1 AS TEXT), substr(@ImeArt, 1, 50) FROM ArkaFisk;
SELECT Plu_Sifra, Plu_Ime FROM ArkaFisk WHERE Sifra_Art = @Sifra_art AND ImeArt = @ImeArt;
