-- Stand-in for SQL Server: procedure sp_BrisiDokrVoZbirni @DokrID_Zb: the intake receipts put into
-- the collective purchase note @DokrID_Zb (sp_ZacuvajDokrVoZbirni) are freed before the note is
-- deleted (a-obrzbpri, ObrZbPri "Oslobodi"), so the next run takes them again.
UPDATE Dokr SET DokrZbId = NULL WHERE DokrZbId = @DokrID_Zb;
