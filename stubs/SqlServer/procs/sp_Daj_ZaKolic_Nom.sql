-- Stand-in for SQL Server: procedure sp_Daj_ZaKolic_Nom @Sifra_Art, @Nom, @ZaKolic OUTPUT (BarKod.KolicVoBarPak;
-- a-matdok's items with Konfig pakuv_maska D and flex_pakuv_maska U: an article scanned by a packing
-- barcode takes that packing's quantity): how many pieces the barcode @Nom of the article stands for
-- (ABarPak, else ABARKOD), 0 when neither knows it.
SELECT COALESCE((SELECT ZaKolic FROM ABarPak WHERE Sifra_Art = @Sifra_Art AND Nom = @Nom),
                (SELECT ZaKolic FROM ABARKOD WHERE Sifra_Art = @Sifra_Art AND Nom = @Nom), 0) AS ZaKolic;
