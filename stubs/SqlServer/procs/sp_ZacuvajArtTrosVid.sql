-- Stand-in for SQL Server: procedure sp_ZacuvajArtTrosVid, one kind of cost of a production line
-- (a-def-tros-vid, BazaArtTrosVid.DodatnoNov, a call per grid row).
INSERT INTO ArtTrosVid (Sifra_Linija, Sifra_TrosV, Normativ, Za_EdMera, Za_Kolku, VarDel)
VALUES (@Sifra_Linija, @Sifra_TrosV, @Normativ, @Za_EdMera, @Za_Kolku, @VarDel);
