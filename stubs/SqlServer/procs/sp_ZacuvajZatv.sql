-- Stand-in for SQL Server: procedure sp_ZacuvajZatv @AnId1, @AnId2, @Iznos, @Iznos_Dev
-- (BazaFinDok.DodatnoNov): document @AnId1 settles @Iznos of document @AnId2.
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev) VALUES (@AnId1, @AnId2, @Iznos, @Iznos_Dev);
