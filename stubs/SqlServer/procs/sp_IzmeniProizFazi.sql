-- Stand-in for SQL Server: procedure sp_IzmeniProizFazi, a production phase changed (a-proizfazi,
-- BazaProizFazi).
UPDATE ProizFazi SET Ime_PFaza = @Ime_PFaza, VlIzlEv = @VlIzlEv, DaliSifOE = @DaliSifOE, DaliSifArt = @DaliSifArt,
    DaliKolic = @DaliKolic, DaliAltKolic = @DaliAltKolic, DaliCena = @DaliCena, DaliLotBr = @DaliLotBr, DaliVodecki = @DaliVodecki
WHERE Sifra_PFaza = @Sifra_PFaza;
