-- Stand-in for SQL Server: procedure sp_NajdiKonfNasObjDok (with Konfig ImeOvojObj set: the material
-- document screen (MaskDokr, table DOKR), the financial documents (MaskFinDok, MaskFinOdobr, ANFINDOK) and
-- other screens ask which site keeps a document; SrvKonfObj.NajdiOdKonfObj): the row of KonfNasObjDok for
-- table @Tabela, unit @Sifra_oe, type @Sifra_dok and sender @Sifra_prim, the most particular one first (a
-- row's 0 or NULL unit, type or sender matching any); its site Izvor and transfer settings as the
-- outputs, none when no row fits (the screen then refuses the document on this site).
SELECT Izvor, Azur_Izvor, Azur_Drug, Sinhr_Bris, PrenosVoObj, Vleci, Turni, Vo_Sifra_Dok
FROM KonfNasObjDok
WHERE Tabela = @Tabela
  AND (IFNULL(Sifra_oe, 0) = 0 OR Sifra_oe = @Sifra_oe) AND (IFNULL(Sifra_dok, 0) = 0 OR Sifra_dok = @Sifra_dok)
  AND (IFNULL(Sifra_prim, 0) = 0 OR Sifra_prim = @Sifra_prim)
ORDER BY (IFNULL(Sifra_oe, 0) <> 0) + (IFNULL(Sifra_dok, 0) <> 0) + (IFNULL(Sifra_prim, 0) <> 0) DESC
LIMIT 1;
