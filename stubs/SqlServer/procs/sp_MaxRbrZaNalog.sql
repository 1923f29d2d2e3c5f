-- Stand-in for SQL Server: procedure sp_MaxRbrZaNalog @Sifra_Nal, @Broj_Nal, @Max1 OUTPUT, @Max2
-- OUTPUT (obrKniz.OdrediBrNal): the last row number of the journal, among its postings (GStav) and
-- among the documents linked to them (AvtVrski); 0 for an empty journal.
-- @KojaVal, @Kto_Anal and @Sifra_OE are never sent to it: every caller (obrKniz, ObrKnizPromet,
-- ObrKnizRazlC, ObrKnizRazlFin, ObrKursniRazl) sends the journal only.
SELECT COALESCE((SELECT MAX(RbrNalog) FROM GStav WHERE Sifra_Nal = @Sifra_Nal AND Broj_Nal = @Broj_Nal), 0) AS Max1,
       COALESCE((SELECT MAX(v.RbrNalog) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID
                 WHERE g.Sifra_Nal = @Sifra_Nal AND g.Broj_Nal = @Broj_Nal), 0) AS Max2;
