-- Stand-in for SQL Server: procedure sp_ZacuvajProizFazi, a new production phase (a-proizfazi,
-- BazaProizFazi).
INSERT INTO ProizFazi (Sifra_PFaza, Ime_PFaza, VlIzlEv, DaliSifOE, DaliSifArt, DaliKolic, DaliAltKolic, DaliCena, DaliLotBr, DaliVodecki)
VALUES (@Sifra_PFaza, @Ime_PFaza, @VlIzlEv, @DaliSifOE, @DaliSifArt, @DaliKolic, @DaliAltKolic, @DaliCena, @DaliLotBr, @DaliVodecki);
