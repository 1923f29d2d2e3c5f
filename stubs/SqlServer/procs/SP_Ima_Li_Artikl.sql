-- Stand-in for SQL Server: procedure SP_Ima_Li_Artikl (UnvMater.ImaLiArtikl: a-katart's button
-- "prom-ref-broj" asks whether the new code is taken; the items a document screen's import takes from
-- a file, UnvNarForm.FormNarStavki): how many articles of the catalogue (KatArt) have code
-- @Sifra_Art, into @KolkuGiIma.
SELECT COUNT(*) AS KolkuGiIma FROM KatArt WHERE Sifra_Art = @Sifra_Art;
