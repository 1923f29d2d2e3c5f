-- Stand-in for SQL Server: procedure sp_ZacuvajDokrVoZbirni, an intake receipt @DokrID_Orig put into
-- the collective purchase note @DokrID_Zb (a-obrzbpri, ObrZbPri): the receipt keeps the note's id.
-- @StaviCena ('D' only in Serbian sites, Konfig Drzava SR) is not applied: the stand-in keeps the link
-- alone (the receipt's DokrZbId).
UPDATE Dokr SET DokrZbId = @DokrID_Zb WHERE DokrID = @DokrID_Orig;
