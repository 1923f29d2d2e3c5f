-- Stand-in for SQL Server: procedure SP_ZacuvajAvtVrski (BazaGStav.ZacuvajAvtVrski): the client
-- document @AnID (or material document @DokrID) joins the summary posting @GStID with its amounts.
INSERT INTO AvtVrski (GStID, AnID, DokrID, DokrZbID, RbrNalog, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, Bazna_Dolzi, Bazna_Pobaruva)
VALUES (@GStID, @AnID, @DokrID, @DokrZbID, @RbrNalog, COALESCE(@Dolzi, 0), COALESCE(@Pobaruva, 0), COALESCE(@Dev_Dolzi, 0), COALESCE(@Dev_Pobaruva, 0),
    COALESCE(@Bazna_Dolzi, 0), COALESCE(@Bazna_Pobaruva, 0));
UPDATE GStav SET KolkuVrski = (SELECT COUNT(*) FROM AvtVrski WHERE GStID = @GStID) WHERE GStID = @GStID;
