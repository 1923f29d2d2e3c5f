-- Stand-in for SQL Server: procedure sp_SM_ImaLi_Datum_BezCenArtProd, whether the article's regular
-- sales price lists leave a day uncovered between the first start and the last end
-- (a-sm-cenartprod, BazaTenokSMCenArtProd.PopolnetostSoCena): 'N' and the first such day, else 'D'.
SELECT CASE WHEN MIN(Prv) IS NULL THEN 'D' ELSE 'N' END AS DobroPopolnet, MIN(Prv) AS Datum_PrvProblem
FROM (SELECT date(a.Vazi_Do, '+1 day') AS Prv FROM SmCenArtProd a
      WHERE a.Sifra_Art = @Sifra_Art AND a.TipRedAkc = 'R' AND a.SmCenArtProdAktiven = 'D'
        AND EXISTS (SELECT 1 FROM SmCenArtProd l WHERE l.Sifra_Art = a.Sifra_Art AND l.TipRedAkc = 'R' AND l.SmCenArtProdAktiven = 'D' AND date(l.Vazi_Od) > date(a.Vazi_Do))
        AND NOT EXISTS (SELECT 1 FROM SmCenArtProd b WHERE b.Sifra_Art = a.Sifra_Art AND b.TipRedAkc = 'R' AND b.SmCenArtProdAktiven = 'D'
                        AND date(b.Vazi_Od) <= date(a.Vazi_Do, '+1 day') AND date(b.Vazi_Do) > date(a.Vazi_Do)));
