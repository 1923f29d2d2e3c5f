-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenDob_Sta_Komb, the rows of a supplier's
-- price list: group 0 (the supplier's own level) and each of the supplier's groups for calculation
-- (PresmGrupa), with the discounts stored for them on @SmCenDobID (none for a new list, id -1).
SELECT g.Broj_PresmGrupa, g.Ime_PresmGrupa, COALESCE(s.Sifra_Plak, 0) AS Sifra_Plak,
    COALESCE(s.RabatProc1, 0) AS RabatProc1, COALESCE(s.Dod_HierRab1, 'D') AS Dod_HierRab1, s.Dod_HierDob1, s.Iskaz_Fra1, s.SmCenDobStaAktiven1,
    COALESCE(s.RabatProc2, 0) AS RabatProc2, s.Dod_HierRab2, s.Dod_HierDob2, s.Iskaz_Fra2, s.SmCenDobStaAktiven2,
    COALESCE(s.RabatProc3, 0) AS RabatProc3, s.Dod_HierRab3, s.Dod_HierDob3, s.Iskaz_Fra3, s.SmCenDobStaAktiven3,
    COALESCE(s.RabatProc4, 0) AS RabatProc4, COALESCE(s.Dod_HierRab4, '3') AS Dod_HierRab4, s.Dod_HierDob4, s.Iskaz_Fra4, s.SmCenDobStaAktiven4,
    COALESCE(s.RabatProc5, 0) AS RabatProc5, COALESCE(s.Dod_HierRab5, '4') AS Dod_HierRab5, s.Dod_HierDob5, s.Iskaz_Fra5, s.SmCenDobStaAktiven5
FROM (SELECT 0 AS Broj_PresmGrupa, '' AS Ime_PresmGrupa
      UNION ALL SELECT Broj_PresmGrupa, Ime_PresmGrupa FROM PresmGrupa WHERE Sifra_Kup = @Sifra_Kup) g
LEFT JOIN SMCenDob_Sta s ON s.SMCenDobID = @SmCenDobID AND s.Sifra_Kup = @Sifra_Kup AND s.Broj_PresmGrupa = g.Broj_PresmGrupa
ORDER BY g.Broj_PresmGrupa;
