-- Stand-in for SQL Server: procedure sp_DajKObjektiZaPrenos @ObjIzvor, @ObjZaPrenos, the clients'
-- trading objects (KObj) to send to the other site (PrefDokVoDrFirma / PrefCentrala PratiKObjekti,
-- the web service's PratiKObj keys them by Sifra_Kup and Sifra_Obj): as sp_DajKomintZaPrenos, those
-- whose mark KObj.Prenesen does not show them sent (empty, or without the site @ObjZaPrenos names).
-- @ObjIzvor, this site's own mark, chooses nothing more (as in sp_DajKomintZaPrenos).
SELECT * FROM KObj
WHERE IFNULL(Prenesen, '') = '' OR (IFNULL(@ObjZaPrenos, '') <> '' AND instr(Prenesen, @ObjZaPrenos) = 0)
ORDER BY Sifra_Kup, Sifra_Obj;
