-- Stand-in for SQL Server: procedure sp_PodigniKonfDat (ObrKonfDat; the dispatch notes read
-- MestoIsporaka): the one row of KonfDat.
SELECT Delov_God, Zatvoreno_Do, Idni_Denovi_Nal, Idni_Denovi_Dok, Idni_Denovi_Nar, MestoIsporaka, Ogranicuva FROM KonfDat;
