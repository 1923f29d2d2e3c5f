-- Stand-in for SQL Server: procedure sp_Odobrenie_Analitika, the analytics of financial approvals
-- (IzvMater.AnalFinOdob, a-anal_finodb): each approval of the period (dates inclusive, NULL open)
-- of the buyer, region and sales representative given (the approval's, or with @KomercKako 'T' the
-- buyer's), with the invoices it is given for.
SELECT a.Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup, a.Sifra_OE, a.Sifra_Dok, a.Broj_Dok, a.Datum_Dok, a.Dolzi + a.Pobaruva AS Iznos,
       a.Danok1 + a.Danok2 AS Danok, f.Sifra_OE AS Sifra_OEF, f.Sifra_Dok AS Sifra_DokF, f.Broj_Dok AS Broj_DokF,
       f.BrojDok AS BrojDokF, s.Iznos_Fra, s.Proc_Odobr
FROM ANFINDOK a JOIN StaOdobr s ON s.AnID_Odob = a.AnID JOIN ANFINDOK f ON f.AnID = s.AnID_Fak
LEFT JOIN Komint k ON k.Sifra_Kup = a.Sifra_Kup
WHERE (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN k.Sifra_Pat ELSE a.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok < date(@Datum_Do, '+1 day'))
ORDER BY a.Sifra_Kup, a.Datum_Dok, a.Broj_Dok, s.rowid;
