-- Stand-in for SQL Server: procedure sp_BrisiABarPak @Sifra_Art: the article's packing barcodes
-- go before a change writes them again (a-barpak); return status 0.
DELETE FROM ABarPak WHERE Sifra_Art = @Sifra_Art;
