-- Stand-in for SQL Server: procedure SP_ZacuvajNivo (BazaNivo, a-nivo): a new price level.
INSERT INTO Nivo (Sifra_Nivo, ImeNivo, Prioritet, Rok_dosp, Kasa, Uces, KojaCena) VALUES (@Sifra_Nivo, @ImeNivo, @Prioritet, @Rok_Dosp, @Kasa, @Uces, @KojaCena);
