-- Stand-in for SQL Server: procedure SP_SM_DajAktUsl_Sta, the terms of an article's suppliers (the
-- clients of its receipts) for its group for calculation (KatArt.broj_presmgrupa): each of their
-- price lists with its row of that group (a-sm-cenartprod's price tab, which lists the active ones
-- still valid; BazaTenokSMCenDob.PodigniAktUslStavki). Kaskadno is the cascade flag that levels 1
-- to 3 share (Dod_HierRab1, as ObrSMCenDob stores it).
SELECT d.Sifra_Kup, d.SMCenDobID AS SmCenDobId, d.SMCenDob_Ime AS SmCenDob_Ime, d.Vazi_Od, d.Vazi_Do, d.Rok_Plak, d.TipRedAkc, d.Aktiven,
    s.Broj_PresmGrupa, s.Sifra_Plak, s.RabatProc1, s.RabatProc2, s.RabatProc3, s.RabatProc4, s.RabatProc5, s.Dod_HierRab1 AS Kaskadno
FROM KatArt a
JOIN SMCenDob d ON d.Sifra_Kup IN (SELECT r.Sifra_Kup FROM Stavr r WHERE r.Sifra_Art = @Sifra_Art AND r.VlIzl = 'V')
JOIN SMCenDob_Sta s ON s.SMCenDobID = d.SMCenDobID AND s.Sifra_Kup = d.Sifra_Kup AND s.Broj_PresmGrupa = CAST(a.broj_presmgrupa AS INT)
WHERE a.Sifra_Art = @Sifra_Art
ORDER BY d.Vazi_Od, d.SMCenDobID;
