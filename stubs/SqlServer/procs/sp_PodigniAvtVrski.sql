-- Stand-in for SQL Server: procedure sp_PodigniAvtVrski @GStID (BazaGStav.PodigniDodatno): the
-- client documents linked to the summary posting, with the link's amounts, the document's
-- client, number, dates, taxes and description, and the account's DaliKupuv.
SELECT v.GStID, v.AnID, v.DokrID, v.RbrNalog, v.Dolzi, v.Pobaruva, v.Dev_Dolzi, v.Dev_Pobaruva, v.Bazna_Dolzi, v.Bazna_Pobaruva,
       COALESCE(n.DaliKupuv, '') AS DaliKupuv, f.Sifra_Kup, f.ImeKup, f.BrojDok, f.Rok, f.Datum_Dok AS DDatum_dok, f.Datum_Dok AS Datum_dok,
       f.Danok1, f.Danok2, f.Opis, f.Kurs, f.KojaVal, f.Sifra_Div, f.Sifra_Pat, f.DanokNeOdb
FROM AvtVrski v
LEFT JOIN FinDok f ON f.AnID = v.AnID
LEFT JOIN Anal n ON n.Kto_Anal = f.Kto
WHERE v.GStID = @GStID
ORDER BY v.RbrNalog, v.AnID;
