-- Stand-in for SQL Server: procedure SP_BrisiGstAnDiv @GStID, @AnID: the parts of a journal posting
-- (and of its client's document @AnID; NULL for a plain posting) spread over divisions and cost
-- centres go, before the posting is written again or deleted (a-gknal and the other postings of
-- SrvGlk.AzStavka under Konfig divizspec D or T).
DELETE FROM GstAnDiv WHERE GStID = @GStID AND IFNULL(AnID, 0) = IFNULL(@AnID, 0);
