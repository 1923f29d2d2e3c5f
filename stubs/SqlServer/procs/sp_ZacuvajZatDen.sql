-- Stand-in for SQL Server: procedure sp_ZacuvajZatDen @AnId1, @AnId2, @Iznos (a-finzatv with Konfig
-- DenZatv_Dev_Dozvoli D and "domestic currency" checked: BazaFinDok.ZacuvajSamoAnZatvDenarski):
-- document @AnId1 settles @Iznos denars of document @AnId2, with no amount in the currency (Zatv).
INSERT INTO Zatv (AnId1, AnId2, Iznos, Iznos_Dev) VALUES (@AnId1, @AnId2, @Iznos, 0);
