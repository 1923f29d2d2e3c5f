-- Stand-in for SQL Server: procedure sp_ZgolemiRbrNalog @Sifra_Nal, @Broj_Nal, @RbrOd (SrvGlk; a-gknal's
-- "insert row" button): the postings of the journal from row @RbrOd on move one row down
-- (GStav.RbrNalog), making room for the inserted row.
UPDATE GStav SET RbrNalog = RbrNalog + 1
WHERE Sifra_Nal = @Sifra_Nal AND Broj_Nal = @Broj_Nal AND RbrNalog >= @RbrOd;
