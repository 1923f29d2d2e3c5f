-- Stand-in for SQL Server: procedure SP_Ima_Li_Artikl @Sifra_Art, @KolkuGiIma OUTPUT (UnvMater.ImaLiArtikl:
-- a-katart's button "prom-ref-broj" asks whether the new code is taken): how many articles have that code.
SELECT COUNT(*) AS KolkuGiIma FROM KatArt WHERE Sifra_Art = @Sifra_Art;
