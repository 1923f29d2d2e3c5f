-- Stand-in for SQL Server: procedure sp_PodigniProizFazi, a production phase by its number
-- (a-proizfazi, BazaProizFazi); no row when it is not stored.
SELECT Sifra_PFaza, Ime_PFaza, VlIzlEv, DaliSifOE, DaliSifArt, DaliKolic, DaliAltKolic, DaliCena, DaliLotBr, DaliVodecki
FROM ProizFazi WHERE Sifra_PFaza = @Sifra_PFaza;
