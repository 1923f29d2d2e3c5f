-- Stand-in for SQL Server: procedure SP_BrisiAvtVrski @GStID, @AnID, @DokrID (BazaGStav, SrvGlk):
-- the link of the summary posting to that document goes.
DELETE FROM AvtVrski WHERE GStID = @GStID AND AnID IS @AnID AND DokrID IS @DokrID;
UPDATE GStav SET KolkuVrski = (SELECT COUNT(*) FROM AvtVrski WHERE GStID = @GStID) WHERE GStID = @GStID;
