-- Stand-in for SQL Server: procedure sp_ZacuvajKonfDat @Delov_God, @Zatvoreno_Do,
-- @Idni_Denovi_Nal, @Idni_Denovi_Dok, @Idni_Denovi_Nar (ObrKonfDat, a-konfdat): the business
-- year, the date up to which documents are closed and how many days ahead journals, documents
-- and orders may be dated, in the one row of KonfDat.
INSERT INTO KonfDat (Delov_God) SELECT @Delov_God WHERE NOT EXISTS (SELECT 1 FROM KonfDat);
UPDATE KonfDat SET Delov_God = @Delov_God, Zatvoreno_Do = @Zatvoreno_Do, Idni_Denovi_Nal = @Idni_Denovi_Nal,
    Idni_Denovi_Dok = @Idni_Denovi_Dok, Idni_Denovi_Nar = @Idni_Denovi_Nar;
