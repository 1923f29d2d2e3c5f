-- Stand-in for SQL Server: procedure sp_Katart_BarKod, the barcode subreport of the article
-- catalogue (IzvMatic.SifArt, standard layout): the extra barcodes (ABARKOD) of the articles the main
-- list shows, with the same code range, subgroup, group, tax, supplier and brand filters.
SELECT b.Sifra_Art, b.Nom, b.ZaKolic
FROM ABARKOD b JOIN KatArt a ON a.Sifra_Art = b.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@Od IS NULL OR a.Sifra_Art >= @Od) AND (@Do IS NULL OR a.Sifra_Art <= @Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Sifra_Drg IS NULL OR a.Sifra_Drg = @Sifra_Drg)
ORDER BY b.Sifra_Art, b.Nom;
