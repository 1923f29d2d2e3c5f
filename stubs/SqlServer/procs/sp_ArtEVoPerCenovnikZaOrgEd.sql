-- Stand-in for SQL Server: procedure sp_ArtEVoPerCenovnikZaOrgEd @Sifra_Art, @Sifra_TipC, @DatumOd,
-- @DatumDo (MaskPerCenCeni.ProveriVoDrugPerCenovnik): the article's prices in the periodic price
-- lists of other types that hold for one of this type's units (TipPerCenVaziZa) in an overlapping
-- period; a row refuses the save.
SELECT c.Sifra_TipC, v.Sifra_OE AS Sifra_Oe, c.Sifra_Art, c.Datum_Od, c.Datum_Do, c.Cena
FROM PerCenCeni c JOIN TipPerCenVaziZa v ON v.Sifra_TipC = c.Sifra_TipC
WHERE c.Sifra_Art = rtrim(@Sifra_Art) AND c.Sifra_TipC <> CAST(@Sifra_TipC AS TEXT)
  AND v.Sifra_OE IN (SELECT Sifra_OE FROM TipPerCenVaziZa WHERE Sifra_TipC = CAST(@Sifra_TipC AS TEXT))
  AND date(c.Datum_Od) <= date(@DatumDo) AND date(COALESCE(c.Datum_Do, '9999-12-31')) >= date(@DatumOd);
