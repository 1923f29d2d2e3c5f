-- Stand-in for SQL Server: procedure sp_tlk_polni_Site1Sif (ObrPolniSite1Sif, a-site1sif): gives
-- every code table of the database (its lookup view lkp_<T>) that has no lookup list in SITE1SIF
-- one, listing its codes and names (frmMatic reads it by KIME).
INSERT INTO SITE1SIF (KIME, CIME, sOpen, prefix, CIIME, KIIME, KOD)
SELECT upper(substr(name, 5)), substr(name, 5), 'SELECT Sifra, Ime AS Ime_______________ FROM ' || name, '', 'Ime', 'Sifra,', ''
FROM sqlite_master
WHERE type = 'view' AND name LIKE 'lkp\_%' ESCAPE '\' AND upper(substr(name, 5)) NOT IN (SELECT KIME FROM SITE1SIF);
