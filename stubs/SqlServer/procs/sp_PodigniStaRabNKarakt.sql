-- Stand-in for SQL Server: procedure sp_PodigniStaRabNKarakt @RabNalId (BazaZapPrerab: the
-- characteristics of a work order's items). The stand-in stores no characteristics of work-order
-- items, so an order has none.
SELECT NULL AS Sifra_Art, NULL AS ImeArt, NULL AS Sifra_Karakt, NULL AS SkrOzn, NULL AS DVredn_Karakt,
       NULL AS CVredn_Karakt, NULL AS KontrSer, NULL AS TokenKontr WHERE 0;
