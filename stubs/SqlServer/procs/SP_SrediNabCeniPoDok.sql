-- Stand-in for SQL Server: procedure SP_SrediNabCeniPoDok @dokrid (UnvMater.SrediNabCeniPoDok; saving an
-- outgoing document (a-matdok, Sifra_Za 1 or 3) of a unit keeping purchase prices by FIFO (OrgEd.NabFifo D)
-- with Konfig nabceni_odma_presm D): each output item of document @dokrid gets as its purchase price
-- (Stavr.NabCena) the FIFO cost of its quantity: the unit's receipts of the article (Stavr V, in date
-- order, at their NabCena) are used up first by the article's earlier outputs of the unit (other documents
-- up to its date, this one's earlier rows), the item takes the layers that follow. An item beyond all
-- receipts keeps its price.
UPDATE Stavr SET NabCena = COALESCE((
    WITH Prethodno AS (
        SELECT COALESCE(SUM(p.Kolic), 0) AS Kol FROM Stavr p
        WHERE p.Sifra_OE = Stavr.Sifra_OE AND p.Sifra_Art = Stavr.Sifra_Art AND p.VlIzl = 'I'
          AND ((p.DokrID <> Stavr.DokrID AND p.Datum_Dok <= Stavr.Datum_Dok) OR (p.DokrID = Stavr.DokrID AND p.RBr < Stavr.RBr))),
    Sloevi AS (
        SELECT v.NabCena, SUM(v.Kolic) OVER (ORDER BY v.Datum_Dok, v.DokrID, v.RBr) - v.Kolic AS Od,
               SUM(v.Kolic) OVER (ORDER BY v.Datum_Dok, v.DokrID, v.RBr) AS Do
        FROM Stavr v WHERE v.Sifra_OE = Stavr.Sifra_OE AND v.Sifra_Art = Stavr.Sifra_Art AND v.VlIzl = 'V')
    SELECT ROUND(SUM((MIN(s.Do, pr.Kol + Stavr.Kolic) - MAX(s.Od, pr.Kol)) * s.NabCena) / (Stavr.Kolic * 1.0), 4)
    FROM Sloevi s, Prethodno pr
    WHERE MIN(s.Do, pr.Kol + Stavr.Kolic) > MAX(s.Od, pr.Kol)
    HAVING SUM(MIN(s.Do, pr.Kol + Stavr.Kolic) - MAX(s.Od, pr.Kol)) >= Stavr.Kolic), NabCena)
WHERE DokrID = @dokrid AND VlIzl = 'I' AND Kolic > 0
  AND EXISTS (SELECT 1 FROM Stavr v WHERE v.Sifra_OE = Stavr.Sifra_OE AND v.Sifra_Art = Stavr.Sifra_Art AND v.VlIzl = 'V');
