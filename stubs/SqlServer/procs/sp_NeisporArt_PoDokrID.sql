-- Stand-in for SQL Server: procedure sp_NeisporArt_PoDokrID, the order lines a document left
-- undelivered, printed under the invoice (Konfig DaliNeispArt D: IzvMater.FakturaKalkulacija,
-- IzvMater.TovarenList): the StaNeReal rows of document @DokrID (what sp_ZacuvajStaNeReal keeps
-- when an invoice is made from an order), ordered, delivered and missing quantity, the order's number.
SELECT r.DokrId, r.NarId, n.Sifra_nar, n.Broj_nar, r.Sifra_art AS Sifra_Art, IFNULL(NULLIF(r.Opis, ''), k.ImeArt) AS ImeArt,
       k.EdMera, r.Kolic_Nar, r.Kolic_Real, r.Kolic_Nar - r.Kolic_Real AS Neisporacano
FROM StaNeReal r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_art LEFT JOIN Naracki n ON n.NarID = r.NarId
WHERE r.DokrId = @DokrID
ORDER BY r.Sifra_art;
