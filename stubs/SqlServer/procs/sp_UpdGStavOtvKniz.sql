-- Stand-in for SQL Server: procedure sp_UpdGStavOtvKniz (a-otvkniz with Konfig daliavtkont 'D',
-- ObrOtvKniz.OtvKniz): a reopened document leaves the summary posting @GstID: its share (@K_Dolzi,
-- @K_Pobar, @KDev_Dolzi, @KDev_Pobar) comes off the posting, its link (AvtVrski of @AnID, @DokrID or
-- @DokrZbID) goes and KolkuVrski counts the links left; a posting left with no link and no amount goes,
-- with its split by divisions (GstAnDiv, kept with @DivizSpec 'D').
UPDATE GStav SET Dolzi = IFNULL(Dolzi, 0) - IFNULL(@K_Dolzi, 0), Pobaruva = IFNULL(Pobaruva, 0) - IFNULL(@K_Pobar, 0),
    Dev_Dolzi = IFNULL(Dev_Dolzi, 0) - IFNULL(@KDev_Dolzi, 0), Dev_Pobaruva = IFNULL(Dev_Pobaruva, 0) - IFNULL(@KDev_Pobar, 0)
WHERE GStID = @GstID;
DELETE FROM AvtVrski WHERE GStID = @GstID
  AND ((@AnID IS NOT NULL AND AnID = @AnID) OR (@DokrID IS NOT NULL AND DokrID = @DokrID) OR (@DokrZbID IS NOT NULL AND DokrZbID = @DokrZbID));
UPDATE GStav SET KolkuVrski = (SELECT COUNT(*) FROM AvtVrski WHERE GStID = @GstID) WHERE GStID = @GstID;
DELETE FROM GstAnDiv WHERE GStID IN (SELECT GStID FROM GStav WHERE GStID = @GstID AND KolkuVrski = 0
    AND Dolzi = 0 AND Pobaruva = 0 AND Dev_Dolzi = 0 AND Dev_Pobaruva = 0);
DELETE FROM GStav WHERE GStID = @GstID AND KolkuVrski = 0 AND Dolzi = 0 AND Pobaruva = 0 AND Dev_Dolzi = 0 AND Dev_Pobaruva = 0;
