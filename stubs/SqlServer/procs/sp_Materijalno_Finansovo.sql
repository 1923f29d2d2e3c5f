-- Stand-in for SQL Server: procedure sp_Materijalno_Finansovo (PodgSporMatFin a-spor_matfin: the
-- material documents against the financial ones): each client's material document (Dokr) of the
-- period beside the financial document of the same unit, type and number (ANFINDOK), their amounts
-- and the difference; by unit and account.
SELECT d.Sifra_oe AS sifra_oe, d.Sifra_dok AS sifra_dok, d.Broj_dok AS broj_dok, d.Datum_dok AS datum_dok, d.Sifra_Kup AS sifra_kup,
       d.Toc200 AS mat_iznos, COALESCE(f.Dolzi + f.Pobaruva, 0) AS fin_iznos, d.Toc200 - COALESCE(f.Dolzi + f.Pobaruva, 0) AS razlika
FROM Dokr d
LEFT JOIN (SELECT Sifra_OE, Sifra_Dok, Broj_Dok, SUM(Dolzi) AS Dolzi, SUM(Pobaruva) AS Pobaruva FROM ANFINDOK GROUP BY Sifra_OE, Sifra_Dok, Broj_Dok) f
       ON f.Sifra_OE = d.Sifra_oe AND f.Sifra_Dok = d.Sifra_dok AND f.Broj_Dok = d.Broj_dok
WHERE COALESCE(d.Sifra_Kup, '') <> ''
  AND (@Datum_DokOd IS NULL OR d.Datum_dok >= @Datum_DokOd) AND (@Datum_DokDo IS NULL OR d.Datum_dok <= @Datum_DokDo)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR d.Kto = @Kto)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
