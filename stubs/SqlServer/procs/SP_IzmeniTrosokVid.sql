-- Stand-in for SQL Server: procedure SP_IzmeniTrosokVid, a changed kind of cost (BazaTrosokVid).
UPDATE TrosokVid SET ImeTrosV = @ImeTrosV, Tip = @Tip WHERE Sifra_TrosV = @Sifra_TrosV;
