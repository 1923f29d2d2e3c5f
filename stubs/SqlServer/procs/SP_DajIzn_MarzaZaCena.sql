-- Stand-in for SQL Server: procedure SP_DajIzn_MarzaZaCena @Cena, OUTPUT @Izn_Marza (BazaTenok.vb
-- BazaTenokParticMarza.DajMarza: a-matdok's receipt, Sifra_Za 2, with Konfig fix_marza_fond above 1, an
-- article whose code starts with 8, MaskDokrStavki.StaviCeniLokacija.vb/.10.vb): the fixed margin of the price band
-- (LstPartic) that price @Cena falls in, from Iznos_Od up to Iznos_Do; 0 outside every band.
SELECT IFNULL((SELECT p.Izn_Marza FROM LstPartic p WHERE @Cena >= p.Iznos_Od AND @Cena <= p.Iznos_Do
    ORDER BY p.Iznos_Od DESC LIMIT 1), 0) AS Izn_Marza;
