-- Stand-in for SQL Server: procedure SP_IzmeniGrNar (BazaGrNar, a-grnar): a changed grouping of orders.
UPDATE GrNar SET ImeGrNar = @ImeGrNar, VlIzlNar = @VlIzlNar, SifNarZatv = @SifNarZatv WHERE Sifra_GrNar = @Sifra_GrNar;
