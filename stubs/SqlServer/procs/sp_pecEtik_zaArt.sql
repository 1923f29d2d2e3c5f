-- Stand-in for SQL Server: procedure sp_pecEtik_zaArt (a-percenceni's "print labels", MaskPerCenCeni:
-- PecEtikNov for one article at the typed price): the article @Sifra_Art's name, barcode, unit and
-- declaration from the catalogue.
SELECT Sifra_Art, ImeArt, IFNULL(Nom, '') AS Nom, EdMera, IFNULL(DeklArt, '') AS DeklArt
FROM KatArt WHERE Sifra_Art = @Sifra_Art;
