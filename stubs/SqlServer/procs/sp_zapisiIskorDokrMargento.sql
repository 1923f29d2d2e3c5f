-- Stand-in for SQL Server: procedure sp_zapisiIskorDokrMargento (ObrMargento, after the terminal collected
-- the points of document @DokrID): the document's points are marked used (MargentoDokr).
INSERT OR REPLACE INTO MargentoDokr (DokrID, Iskoristena) VALUES (@DokrID, 'D');
