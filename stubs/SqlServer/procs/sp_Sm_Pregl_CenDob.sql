-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenDob, a supplier's price list (all its lists
-- when @SmCenDobID is 0) with each group's five discounts (a-sm-cendob, print, IzvSMR.SMCenDob).
SELECT c.Sifra_Kup, k.ImeKup, c.SMCenDobID AS SmCenDobID, c.SMCenDob_Ime AS SmCenDob_Ime, c.Vazi_Od, c.Vazi_Do, c.Rok_Plak,
    c.TipRedAkc, c.Aktiven, s.Broj_PresmGrupa, g.Ime_PresmGrupa,
    s.RabatProc1, s.RabatProc2, s.RabatProc3, s.RabatProc4, s.RabatProc5
FROM SMCenDob c
JOIN SMCenDob_Sta s ON s.SMCenDobID = c.SMCenDobID
LEFT JOIN Komint k ON k.Sifra_Kup = c.Sifra_Kup
LEFT JOIN PresmGrupa g ON g.Sifra_Kup = c.Sifra_Kup AND g.Broj_PresmGrupa = s.Broj_PresmGrupa
WHERE c.Sifra_Kup = @Sifra_Kup AND (COALESCE(@SmCenDobID, 0) = 0 OR c.SMCenDobID = @SmCenDobID)
ORDER BY c.Vazi_Od, c.SMCenDobID, s.Broj_PresmGrupa;
