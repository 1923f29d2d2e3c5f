-- Stand-in for SQL Server: procedure sp_SM_ImaLi_Datum_BezCenDob, whether the supplier's regular
-- price lists leave a day uncovered between the first start and the last end (a-sm-cendob,
-- BazaTenokSMCenDob.PopolnetostSoCena): 'N' and the first such day, else 'D'.
SELECT CASE WHEN MIN(Prv) IS NULL THEN 'D' ELSE 'N' END AS DobroPopolnet, MIN(Prv) AS Datum_PrvProblem
FROM (SELECT date(a.Vazi_Do, '+1 day') AS Prv FROM SMCenDob a
      WHERE a.Sifra_Kup = @Sifra_Kup AND a.TipRedAkc = 'R' AND a.Aktiven = 'D'
        AND EXISTS (SELECT 1 FROM SMCenDob l WHERE l.Sifra_Kup = a.Sifra_Kup AND l.TipRedAkc = 'R' AND l.Aktiven = 'D' AND date(l.Vazi_Od) > date(a.Vazi_Do))
        AND NOT EXISTS (SELECT 1 FROM SMCenDob b WHERE b.Sifra_Kup = a.Sifra_Kup AND b.TipRedAkc = 'R' AND b.Aktiven = 'D'
                        AND date(b.Vazi_Od) <= date(a.Vazi_Do, '+1 day') AND date(b.Vazi_Do) > date(a.Vazi_Do)));
