-- Stand-in for SQL Server: procedure sp_BrisiTipArtZal (a-tipartzal): a kind of article removed.
DELETE FROM TipArtZal WHERE Sifra_TipArtZal = CAST(@Sifra_TipArtZal AS INTEGER);
