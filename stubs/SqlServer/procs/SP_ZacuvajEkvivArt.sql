-- Stand-in for SQL Server: procedure SP_ZacuvajEkvivArt (BazaEkvivArt.CistoDodatnoNov): one article of
-- the group of equivalents @Idekviv.
INSERT INTO EkvivArt (IdEkviv, Rbr, Sifra_Art, Za_Kolku) VALUES (@Idekviv, @Rbr, @Sifra_art, @Za_Kolku);
