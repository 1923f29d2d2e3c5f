-- Stand-in for SQL Server: procedure SP_ZacuvajPodgrWeb (BazaPodgrWeb, a-podgrweb): a new web shop subgroup.
INSERT INTO PodgrWeb (Sifra_PodgrWeb, Ime_PodgrWeb, Sifra_GrWeb) VALUES (@Sifra_PodgrWeb, @Ime_PodgrWeb, @Sifra_GrWeb);
