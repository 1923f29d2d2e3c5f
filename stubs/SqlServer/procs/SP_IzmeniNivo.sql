-- Stand-in for SQL Server: procedure SP_IzmeniNivo (BazaNivo, a-nivo): a changed price level.
UPDATE Nivo SET ImeNivo = @ImeNivo, Prioritet = @Prioritet, Rok_dosp = @Rok_Dosp, Kasa = @Kasa, Uces = @Uces, KojaCena = @KojaCena WHERE Sifra_Nivo = @Sifra_Nivo;
