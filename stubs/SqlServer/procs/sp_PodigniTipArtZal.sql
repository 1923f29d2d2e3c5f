-- Stand-in for SQL Server: procedure sp_PodigniTipArtZal @Sifra_TipArtZal: one kind of article by how
-- it is kept (a-tipartzal, BazaTipArtZal): whether it has purchase and sale prices and where stock is kept.
SELECT * FROM TipArtZal WHERE (@Sifra_TipArtZal IS NULL OR Sifra_TipArtZal = CAST(@Sifra_TipArtZal AS INTEGER));
