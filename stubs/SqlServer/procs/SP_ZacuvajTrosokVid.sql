-- Stand-in for SQL Server: procedure SP_ZacuvajTrosokVid (BazaTrosokVid, a-trosokvid): a new kind of cost.
INSERT INTO TrosokVid (Sifra_TrosV, ImeTrosV, Tip) VALUES (@Sifra_TrosV, @ImeTrosV, @Tip);
