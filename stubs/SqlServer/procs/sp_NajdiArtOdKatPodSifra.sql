-- Stand-in for SQL Server: procedure sp_NajdiArtOdKatPodSifra (with Konfig daliboivel 'D', a code typed
-- or scanned into an article field, BarKod.DajArtBojaGolOdPodsifri): the article, colour and size of the
-- sub-code (KatPodSifra) whose sub-code or barcode is @Nom; none when no sub-code has it (the field
-- then looks for the article's own code and barcodes).
SELECT Sifra_Art, Sifra_Boja, Sifra_Velic FROM KatPodSifra
WHERE Sifra_PodSif_Art = @Nom OR Nom = @Nom
ORDER BY Sifra_PodSif_Art = @Nom DESC LIMIT 1;
