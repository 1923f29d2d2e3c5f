-- Stand-in for SQL Server: procedure SP_ZacuvajKonfCeni, a new price configuration row.
INSERT INTO KonfCeni (sifra_dok, sifra_oe, sifra_prim, dalimoze, kojacena, kojacenam, vlezicena, vlezicena1)
VALUES (@sifra_dok, @sifra_oe, @sifra_prim, @DaliMoze, @KojaCena, @KojaCenaM, @VleziCena, @VleziCena1);
