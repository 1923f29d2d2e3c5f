-- Stand-in for SQL Server: procedure sp_BrisiArtTrosVid, every kind of cost of a production line,
-- before a change writes them again (a-def-tros-vid).
DELETE FROM ArtTrosVid WHERE Sifra_Linija = @Sifra_Linija;
