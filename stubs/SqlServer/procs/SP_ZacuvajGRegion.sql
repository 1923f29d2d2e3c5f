-- Stand-in for SQL Server: procedure SP_ZacuvajGRegion (BazaGRegion, a-gregion): a new region of clients.
INSERT INTO GRegion (Sifra_Reg, ImeRegion) VALUES (rtrim(@Sifra_Reg), @ImeRegion);
