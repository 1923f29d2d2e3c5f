-- Stand-in for SQL Server: procedure sp_ProvIstBarKodProdMest, another point of sale with the same
-- barcode (BazaProdMest.ProveriBarKod): its code, or NULL.
SELECT (SELECT Sifra_Mest FROM ProdMest WHERE BarKod = @Barkod AND Sifra_Mest <> COALESCE(@Sifra_MestProv, '')
        ORDER BY Sifra_Mest LIMIT 1) AS Sifra_Mest;
