-- Stand-in for SQL Server: procedure sp_ArtEVoPerCenovnikPoOrgEd @Sifra_Art, @Sifra_OE, @Datum_Dok
-- (MaskDokrStavki.ProveriArtVoPerCenPoOrgEd, a-matdok: Alt+M on an item): the article's price in the
-- periodic price lists (PerCenCeni) that hold for the document's unit on its date, the unit's own
-- or one of a type valid for the unit or its group (TipPerCenVaziZa, SGrOrg), first by the
-- type's priority (Prioritet 1 before 2), with the type's TipCen (1 or empty a periodic list, else a regular one).
SELECT p.Sifra_TipC, t.TipCen, p.Sifra_Art, p.Datum_Od, p.Datum_Do, p.Cena
FROM PerCenCeni p LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = p.Sifra_TipC
WHERE p.Sifra_Art = rtrim(@Sifra_Art)
  AND (p.Sifra_OE = CAST(@Sifra_OE AS INT)
       OR (p.Sifra_OE IS NULL AND EXISTS (SELECT 1 FROM TipPerCenVaziZa v WHERE v.Sifra_TipC = p.Sifra_TipC
           AND (v.Sifra_OE = CAST(@Sifra_OE AS INT)
                OR v.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = CAST(@Sifra_OE AS INT))))))
  AND date(p.Datum_Od) <= date(@Datum_Dok) AND date(COALESCE(p.Datum_Do, '9999-12-31')) >= date(@Datum_Dok)
ORDER BY IFNULL(t.Prioritet, 0), p.Datum_Od DESC;
