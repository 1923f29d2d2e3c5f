-- Stand-in for SQL Server: procedure sp_PodigniKonfCeni @sifra_dok, @sifra_oe, @sifra_prim, the
-- price configuration of a document type / unit / receiving unit (0 = any).
SELECT sifra_dok, sifra_oe, sifra_prim, dalimoze, kojacena, kojacenam, vlezicena, vlezicena1 FROM KonfCeni
WHERE IFNULL(sifra_dok, 0) = IFNULL(@sifra_dok, 0) AND IFNULL(sifra_oe, 0) = IFNULL(@sifra_oe, 0) AND IFNULL(sifra_prim, 0) = IFNULL(@sifra_prim, 0);
