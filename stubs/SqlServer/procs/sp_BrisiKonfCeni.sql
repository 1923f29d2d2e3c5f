-- Stand-in for SQL Server: procedure sp_BrisiKonfCeni, removes a price configuration row.
DELETE FROM KonfCeni
WHERE IFNULL(sifra_dok, 0) = IFNULL(@sifra_dok, 0) AND IFNULL(sifra_oe, 0) = IFNULL(@sifra_oe, 0) AND IFNULL(sifra_prim, 0) = IFNULL(@sifra_prim, 0);
