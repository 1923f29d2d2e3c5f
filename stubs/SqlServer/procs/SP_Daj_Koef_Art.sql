-- Stand-in for SQL Server: procedure SP_Daj_Koef_Art (the document items' alternative quantity with Konfig
-- kgr_altkolic 'P', rtnZelez.KoefDaj: MaskDokrStavki, MaskDevKalk, MaskDGen): the article @Sifra_Art's
-- control factor (KatArt.Koef) and exact factor (KolkuDrg).
SELECT Sifra_Art, Koef, KolkuDrg FROM KatArt WHERE Sifra_Art = @Sifra_Art;
