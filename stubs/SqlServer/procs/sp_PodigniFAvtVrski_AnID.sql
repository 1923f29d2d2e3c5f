-- Stand-in for SQL Server: procedure sp_PodigniFAvtVrski_AnID (a-otvkniz with Konfig daliavtkont 'D',
-- ObrOtvKniz.OtvKniz, for a document whose financial document came from the posting, Odnadvor 'F'): the
-- summary postings that financial document @AnID joined (AvtVrski), with its amounts in each.
SELECT GStID, Dolzi, Pobaruva, Dev_Dolzi, Dev_Pobaruva, RbrNalog FROM AvtVrski WHERE AnID = @AnID ORDER BY RbrNalog, GStID;
