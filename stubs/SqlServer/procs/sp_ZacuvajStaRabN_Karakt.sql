-- Stand-in for SQL Server: procedure sp_ZacuvajStaRabN_Karakt @RabNalId, @Sifra_art, @Sifra_karakt,
-- @DVredn_Karakt, @CVredn_Karakt, @KontrSer, @TokenKontr (BazaZapPrerab.DodajStaRabNKarakt, a-zprerab
-- saved): one characteristic of an item of the work order.
INSERT INTO StaRabNKarakt (RabNalId, Sifra_Art, Sifra_Karakt, DVredn_Karakt, CVredn_Karakt, KontrSer, TokenKontr)
VALUES (@RabNalId, @Sifra_art, @Sifra_karakt, @DVredn_Karakt, @CVredn_Karakt, @KontrSer, @TokenKontr);
