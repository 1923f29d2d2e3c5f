-- Stand-in for SQL Server: procedure sp_KartNaracArt (a-kartart with "Po fakt nar",
-- IzvMater.KarArtPoFaktNar): the card of article @Sifra_Art by orders: each order item (StaNaracki
-- of Naracki) in unit @Sifra_OE (or those of the unit group @KoiOE; all when both are null), ordered
-- from @Datum_Od to @Datum_Do (open ends when null), of the order group @Sifra_GrNar (the order
-- type's, TipNarac.Sifra_GrNar; all when null), with the quantity invoiced on it (the output items,
-- Stavr, that carry the order's NarID), what is left, and the price and value, with the item's tax
-- when @SoDanok is 'D'.
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar,
       n.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt AS ImeArt, s.Kolic AS Naracano,
       IFNULL(f.Kolic, 0) AS Fakturirano, s.Kolic - IFNULL(f.Kolic, 0) AS Ostanato,
       ROUND(s.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END, 4) AS Cena,
       ROUND(s.Kolic * s.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END, 2) AS Iznos
FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID
     JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
     LEFT JOIN TipNarac tn ON tn.Sifra_Nar = n.Sifra_nar
     LEFT JOIN (SELECT NarID, Sifra_Art, SUM(Kolic) AS Kolic FROM Stavr WHERE VlIzl = 'I' AND NarID IS NOT NULL GROUP BY NarID, Sifra_Art) f
            ON f.NarID = CAST(n.NarID AS TEXT) AND f.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR n.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Do))
  AND (@Sifra_GrNar IS NULL OR tn.Sifra_GrNar = @Sifra_GrNar)
ORDER BY n.Datum_nar, n.Broj_nar;
