-- Stand-in for SQL Server: procedure sp_Daj_SGrDok @GrDok (BazaTenokGrDok.DajSGrDok: the document
-- and order types that make up a group of documents, e.g. 'Proekti' for the projects' lists). The
-- stand-in keeps no groups' members, so a group has none.
SELECT NULL AS Sifra_Dok, NULL AS Sifra_Nar, NULL AS ImeDok, NULL AS ImeNar, NULL AS NaslovDok, NULL AS NaslovNar,
       NULL AS PodTipNar WHERE 0;
