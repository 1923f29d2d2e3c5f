-- Stand-in for SQL Server: procedure sp_WHM_GenerLokacPoSolsalix @Sifra_oe, @Solsalix_ID, @Lokac_X,
-- @Poc_Y, @Poc_Z, @Poc_W, @Kr_Y, @Kr_Z, @Kr_W, @Lokac_DaliPovekeArt, @Lokac_DaliPovekeLot
-- (a-gener_lokacii, ObrGenerLokPoSolsalix): one location of the section for each level Y and place
-- Z (and W, with a fourth dimension) in the ranges, named X-YY-ZZ(-WW) and with that name as its
-- barcode; a location the unit already has is left as it is.
WITH RECURSIVE
    Y(n) AS (SELECT @Poc_Y UNION ALL SELECT n + 1 FROM Y WHERE n < @Kr_Y),
    Z(n) AS (SELECT @Poc_Z UNION ALL SELECT n + 1 FROM Z WHERE n < @Kr_Z),
    W(n) AS (SELECT @Poc_W UNION ALL SELECT n + 1 FROM W WHERE n < @Kr_W),
    Novi AS (SELECT @Lokac_X || printf('-%02d-%02d', Y.n, Z.n) || CASE WHEN @Kr_W > 0 THEN printf('-%02d', W.n) ELSE '' END AS Lokac_ID,
                    Y.n AS Ly, Z.n AS Lz, CASE WHEN @Kr_W > 0 THEN W.n END AS Lw
             FROM Y, Z, W WHERE @Kr_W > 0 OR W.n = @Poc_W)
INSERT OR IGNORE INTO WhmLokacija (Sifra_Oe, Lokac_ID, Solsalix_ID, Lokac_Ime, Lokac_BarKod, Lokac_Aktiven, Lokac_X, Lokac_Y, Lokac_Z, Lokac_W,
                                   Lokac_DaliPovekeArt, Lokac_DaliPovekeLot, Lokac_Pick)
SELECT @Sifra_oe, n.Lokac_ID, s.Solsalix_ID, s.Solsalix_Ime || ' ' || n.Lokac_ID, n.Lokac_ID, 'D', @Lokac_X, n.Ly, n.Lz, n.Lw,
       @Lokac_DaliPovekeArt, @Lokac_DaliPovekeLot, 'N'
FROM Novi n JOIN WhmSekcija s ON s.Sifra_Oe = @Sifra_oe AND s.Solsalix_ID = @Solsalix_ID;
