-- Stand-in for SQL Server: procedure sp_PregledAvtKont_TipDok (IzvFin.PrAvtKont, the subreport of the
-- automatic accounting rules' list, a-avtkont): the document types (TipDok) of each document group
-- that a rule names, by group and type.
SELECT t.Sif_GrDok AS Sif_GrDok, t.Sifra_dok AS Sifra_Dok, t.ImeDok AS ImeDok
FROM TipDok t
WHERE t.Sif_GrDok IN (SELECT a.Sif_GrDok FROM AvtKont a)
ORDER BY t.Sif_GrDok, t.Sifra_dok;
