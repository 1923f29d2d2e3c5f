-- Stand-in for SQL Server: procedure sp_ProveriKatartAlt_Sifra @Sifra_Art, @Alt_Sifra (MaskArt,
-- a-katart with Konfig ProvDuplaAltSifra D: an alternative code typed): the other article that
-- already has that alternative code; no row when none has it.
SELECT Sifra_Art FROM KatArt WHERE alt_sifra = @Alt_Sifra AND Sifra_Art <> @Sifra_Art ORDER BY Sifra_Art LIMIT 1;
