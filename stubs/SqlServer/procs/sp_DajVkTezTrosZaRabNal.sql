-- Stand-in for SQL Server: procedure sp_DajVkTezTrosZaRabNal @DokrID, OUTPUT @VkTezinaTros (MaskMagStavr.DodeliOdObj.vb
-- DajZaProcRand: a-magstavr saving the receipt of a work order in a unit that takes the supplier from the
-- items, OrgEd Dobav_Stavr V; the items' yield is their quantity over this weight): the total weight the
-- work order of document @DokrID (DokRabNal) consumed: the items (Stavr) of its outgoing documents
-- (VlIzl I), each quantity times the article's weight (KatArt.tezina; the quantity itself when the
-- article has none, as for goods kept in kg). 0 for a document of no work order.
SELECT IFNULL((SELECT SUM(ABS(s.Kolic) * CASE WHEN IFNULL(k.tezina, 0) > 0 THEN k.tezina ELSE 1 END)
    FROM DokRabNal o JOIN DokRabNal t ON t.RabNalID = o.RabNalID
    JOIN Dokr d ON d.DokrID = t.DokrID AND d.VlIzl = 'I'
    JOIN Stavr s ON s.DokrID = d.DokrID
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    WHERE o.DokrID = @DokrID), 0) AS VkTezinaTros;
