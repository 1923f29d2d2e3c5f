-- Stand-in for SQL Server: procedure SP_IzmeniGrupa: a changed group (the values of SP_ZacuvajGrupa).
UPDATE Grupi SET Ime_Gr = @Ime_Gr, Sifra_PodOblast = @Sifra_PodOblast, Kto_Anal_Grp = @Kto_Anal_Grp WHERE Sifra_Gr = @Sifra_Gr;
