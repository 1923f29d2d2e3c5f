-- Stand-in for SQL Server: procedure sp_Odobrenie_Pregled, the printed financial approval
-- (IzvMater.FinOdobrenie, a-pec_finodb): one row per invoice it is given for, with the invoice's
-- amount, VAT rate, percentage and the approved amount and its VAT; as outputs the buyer, the
-- sales representative, the approval's amount and date.
SELECT a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, f.BrojDok AS BrojDokF, f.Sifra_OE AS Sifra_OEF, f.Sifra_Dok AS Sifra_DokF,
       f.Broj_Dok AS Broj_DokF, f.Datum_Dok AS Datum_DokF, s.Iznos_Fra, s.POsn, s.Proc_Odobr,
       ROUND(s.Iznos_Fra * s.Proc_Odobr / 100.0, 2) AS Iznos_Odob,
       ROUND(s.Iznos_Fra * s.Proc_Odobr / 100.0 - s.Iznos_Fra * s.Proc_Odobr / 100.0 / (1 + s.POsn / 100.0), 2) AS Danok_Odob
FROM ANFINDOK a JOIN StaOdobr s ON s.AnID_Odob = a.AnID JOIN ANFINDOK f ON f.AnID = s.AnID_Fak
WHERE a.Sifra_OE = @Sifra_OE AND a.Sifra_Dok = @Sifra_Dok AND a.Broj_Dok = @Broj_Dok
ORDER BY s.rowid;
SELECT a.Sifra_Kup, a.Sifra_Pat, a.Dolzi + a.Pobaruva AS Dolzi, a.Datum_Dok AS Datum_Odob
FROM ANFINDOK a WHERE a.Sifra_OE = @Sifra_OE AND a.Sifra_Dok = @Sifra_Dok AND a.Broj_Dok = @Broj_Dok;
