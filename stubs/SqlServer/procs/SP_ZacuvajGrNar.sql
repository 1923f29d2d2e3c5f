-- Stand-in for SQL Server: procedure SP_ZacuvajGrNar (BazaGrNar, a-grnar): a new grouping of orders.
INSERT INTO GrNar (Sifra_GrNar, ImeGrNar, VlIzlNar, SifNarZatv) VALUES (@Sifra_GrNar, @ImeGrNar, @VlIzlNar, @SifNarZatv);
