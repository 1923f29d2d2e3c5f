-- Stand-in for SQL Server: procedure sp_Daj_Sledna_Alt_Sifra @Alt_Sifra OUTPUT (UnvMater.NajdiSlednaAltSifra;
-- a-katart with Konfig alt_sif_uniq D gives a new article the code after it): the highest numeric
-- alternative code of the articles (KatArt.alt_sifra), 0 when none is numeric.
SELECT CAST(COALESCE(MAX(CAST(alt_sifra AS INTEGER)), 0) AS TEXT) AS Alt_Sifra
FROM KatArt
WHERE TRIM(COALESCE(alt_sifra, '')) <> '' AND TRIM(alt_sifra) NOT GLOB '*[^0-9]*';
