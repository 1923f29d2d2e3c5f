-- Stand-in for SQL Server: procedure SP_ZacuvajTrosokVid, a new kind of cost (BazaTrosokVid).
INSERT INTO TrosokVid (Sifra_TrosV, ImeTrosV, Tip) VALUES (@Sifra_TrosV, @ImeTrosV, @Tip);
