-- Stand-in for SQL Server: procedure SP_IzmeniTrosokVid (a-trosokvid): a kind of cost changed.
UPDATE TrosokVid SET ImeTrosV = @ImeTrosV, Tip = @Tip WHERE Sifra_TrosV = @Sifra_TrosV;
