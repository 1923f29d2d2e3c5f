-- Stand-in for SQL Server: procedure SP_NajdiKonfCeni @sifra_dok, @sifra_oe, @sifra_prim, @KojaCena
-- OUTPUT, @KojaCenaM OUTPUT, @DaliMoze OUTPUT, @VleziCena OUTPUT, @VleziCena1 OUTPUT
-- (UnvMater.DajKoiCeniIMoze; a-matdok, a-devkalk, a-magstavr ... with Konfig KonfICeni D, C or K,
-- once the unit and type are typed): the price configuration of the document type / unit /
-- receiving unit that a-konfceni keeps (KonfCeni, 0 = any), the row naming more of the three
-- first (the type before the unit before the receiver): which price and stock price the document
-- shows, whether the combination is allowed, whether the prices may be typed; nothing when none.
SELECT kojacena AS KojaCena, kojacenam AS KojaCenaM, dalimoze AS DaliMoze, vlezicena AS VleziCena, vlezicena1 AS VleziCena1
FROM KonfCeni
WHERE IFNULL(sifra_dok, 0) IN (0, CAST(@sifra_dok AS INTEGER))
  AND IFNULL(sifra_oe, 0) IN (0, CAST(@sifra_oe AS INTEGER))
  AND IFNULL(sifra_prim, 0) IN (0, CAST(@sifra_prim AS INTEGER))
ORDER BY (IFNULL(sifra_dok, 0) <> 0) * 4 + (IFNULL(sifra_oe, 0) <> 0) * 2 + (IFNULL(sifra_prim, 0) <> 0) DESC
LIMIT 1;
