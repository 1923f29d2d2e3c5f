-- Stand-in for SQL Server: procedure sp_PodigniFirParal [@ImeBaza] (BazaTenokFirParal: the
-- parallel companies' databases whose clients and articles are shared, and the details of one).
-- The stand-in serves one database and keeps no parallel companies, so there are none.
SELECT NULL AS Rbr, NULL AS ImeBaza, NULL AS ImeFirma, NULL AS DaliKup, NULL AS DaliArt, NULL AS DaliArtCeni,
       NULL AS DaliAnal, NULL AS DaliPodelKup, NULL AS Sifra_Kup_Za_Izlezna_Faktura,
       NULL AS Sifra_Kup_Za_Vlezna_Faktura, NULL AS Sifra_Oe_Za_Vlezna_Faktura WHERE 0;
