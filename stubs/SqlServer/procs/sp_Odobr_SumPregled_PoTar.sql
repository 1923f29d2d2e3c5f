-- Stand-in for SQL Server: procedure sp_Odobr_SumPregled_PoTar, the printed financial approval's
-- totals per VAT rate: the approved amount without VAT and its VAT (IzvMater.FinOdobrenie).
SELECT s.POsn, ROUND(SUM(s.Iznos_Fra * s.Proc_Odobr / 100.0 / (1 + s.POsn / 100.0)), 2) AS Osnovica,
       ROUND(SUM(s.Iznos_Fra * s.Proc_Odobr / 100.0 - s.Iznos_Fra * s.Proc_Odobr / 100.0 / (1 + s.POsn / 100.0)), 2) AS Danok
FROM ANFINDOK a JOIN StaOdobr s ON s.AnID_Odob = a.AnID
WHERE a.Sifra_OE = @Sifra_OE AND a.Sifra_Dok = @Sifra_Dok AND a.Broj_Dok = @Broj_Dok
GROUP BY s.POsn ORDER BY s.POsn;
