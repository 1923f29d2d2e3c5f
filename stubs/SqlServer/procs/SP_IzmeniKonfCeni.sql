-- Stand-in for SQL Server: procedure SP_IzmeniKonfCeni, changes a price configuration row.
UPDATE KonfCeni SET dalimoze = @DaliMoze, kojacena = @KojaCena, kojacenam = @KojaCenaM, vlezicena = @VleziCena, vlezicena1 = @VleziCena1
WHERE IFNULL(sifra_dok, 0) = IFNULL(@sifra_dok, 0) AND IFNULL(sifra_oe, 0) = IFNULL(@sifra_oe, 0) AND IFNULL(sifra_prim, 0) = IFNULL(@sifra_prim, 0);
