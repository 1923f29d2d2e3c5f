-- Stand-in for SQL Server: procedure sp_BrisiSostPelveLinStavki @Sifra_Art, @Sifra_Boja (a-sostav-t,
-- BazaPelveLinSostav.DodatnoBrisi: a delete, and a change before its rows are stored again): removes
-- article @Sifra_Art's bill of material in colour @Sifra_Boja (SostavPelveLin).
DELETE FROM SostavPelveLin WHERE Sifra_Art = @Sifra_Art AND Sifra_Boja = @Sifra_Boja;
