-- Stand-in for SQL Server: procedure sp_DajKObjektiZaPrenos @ObjIzvor, @ObjZaPrenos, the clients'
-- trading objects (KObj) to send to the other site (PrefDokVoDrFirma / PrefCentrala PratiKObjekti,
-- the web service's PratiKObj keys them by Sifra_Kup and Sifra_Obj): as sp_DajKomintZaPrenos, the
-- stand-in keeps no per-site transfer marks, so every object.
SELECT * FROM KObj ORDER BY Sifra_Kup, Sifra_Obj;
