-- Stand-in for SQL Server: procedure sp_BrisiGstFinKluc @GstID (a-gknal and every posting SrvGlk
-- writes or deletes with Konfig finizvsys D: BazaTenokGstFinKluc.BrisiFinKlucStavki): the posting's
-- financial keys go from GstFinKluc before they are written again.
DELETE FROM GstFinKluc WHERE GstID = @GstID;
