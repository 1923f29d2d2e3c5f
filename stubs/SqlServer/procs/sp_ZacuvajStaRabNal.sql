-- Stand-in for SQL Server: procedure sp_ZacuvajStaRabNal, one item of a work order; answers @SRNID.
-- @TokenKontr (a-zprerab): the line's token, which its characteristics keep (StaRabNKarakt), not StaRabNal.
INSERT INTO StaRabNal (RabNalID, Sifra_Art, Kolic, Cena, KontrSer, Kolic_Repro, Proizv_EdVreme, Potros_EdVreme, Sir_Hilz,
    Opis_StaRab, Proc_Proiz_Od_Repro, Proc_Skart_Plan, Kolic_Energ_Aktuel, Kolic_Energ_Alt_Aktuel, Kolic_Skart_Aktuel, Ozn_Dekl, Alt_Kolic)
VALUES (@RabNalID, @Sifra_Art, @Kolic, @Cena, @KontrSer, @Kolic_Repro, @Proizv_EdVreme, @Potros_EdVreme, @Sir_Hilz,
    @Opis_StaRab, @Proc_Proiz_Od_Repro, @Proc_Skart_Plan, @Kolic_Energ_Aktuel, @Kolic_Energ_Alt_Aktuel, @Kolic_Skart_Aktuel, @Ozn_Dekl, @Alt_Kolic);
SELECT last_insert_rowid() AS SRNID;
