-- Stand-in for SQL Server: procedure SP_IzmeniPodgrWeb (BazaPodgrWeb, a-podgrweb): a changed web shop subgroup.
UPDATE PodgrWeb SET Ime_PodgrWeb = @Ime_PodgrWeb, Sifra_GrWeb = @Sifra_GrWeb WHERE Sifra_PodgrWeb = @Sifra_PodgrWeb;
