-- Stand-in for SQL Server: procedure sp_BrisiBrStaNarac @NarId, OUTPUT @Greska (BazaNaracki.BrisiImaseSB:
-- an order screen, e.g. a-profak, deleting or changing an order whose items carry serial numbers,
-- KontrSer "SB>from-to", as the screens give them with Konfig PocSifArtSoSerBr): the serial numbers of
-- the order's items (StaNaracki of @NarId) are given back, their KontrSer cleared; @Greska 0.
UPDATE StaNaracki SET KontrSer = NULL WHERE NarID = @NarId AND KontrSer LIKE 'SB>%';
SELECT 0 AS Greska;
