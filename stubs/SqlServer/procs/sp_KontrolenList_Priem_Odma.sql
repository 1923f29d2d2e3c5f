-- Stand-in for SQL Server: procedure sp_KontrolenList_Priem_Odma @SpecOzn, @Sifra_Oe, @Lot, @ImeArt,
-- @Isporacatel, @Kolic, @SifArt, @Datum (IzvMater.KontrListPriemOdma: a-magstavr's item with
-- "identifikaciona kartica" ticked, F5 or after a weighing): the identification card of the item being
-- typed, printed at once from the typed values: the special mark, unit @Sifra_Oe with its name
-- (OrgEd), lot, article @SifArt with the typed name (else the catalogue's, KatArt) and its unit of
-- measure, the supplier, quantity and date.
SELECT @SpecOzn AS SpecOzn, @Sifra_Oe AS Sifra_Oe, o.ImeOrg, @Lot AS LotBr, @SifArt AS Sifra_Art,
    COALESCE(@ImeArt, a.ImeArt) AS ImeArt, a.EdMera, @Isporacatel AS Isporacatel, @Kolic AS Kolic, @Datum AS Datum_Dok
FROM (SELECT 1) x
LEFT JOIN OrgEd o ON o.Sifra_OE = @Sifra_Oe
LEFT JOIN KatArt a ON a.Sifra_Art = @SifArt;
