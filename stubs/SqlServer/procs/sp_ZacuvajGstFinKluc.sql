-- Stand-in for SQL Server: procedure sp_ZacuvajGstFinKluc @GstID, @RbrStavka, @Sifra_Kluc, @Iznos,
-- @Tip_Podatok, @Sifra_Podatok, @ProcentKluc, @ZabelKluc, @Sifra_Kl_Sleden (not sent when none),
-- @Iskluci (a-gknal with Konfig finizvsys D, a posting's key text saved:
-- BazaTenokGstFinKluc.ZacuvajStaFinKlucStavki): one line of the posting's financial keys into
-- GstFinKluc.
INSERT INTO GstFinKluc (GstID, RbrStavka, Sifra_Kluc, Iznos, Tip_Podatok, Sifra_Podatok, ProcentKluc, ZabelKluc, Sifra_Kl_Sleden, Iskluci)
VALUES (@GstID, @RbrStavka, @Sifra_Kluc, @Iznos, @Tip_Podatok, @Sifra_Podatok, @ProcentKluc, @ZabelKluc, @Sifra_Kl_Sleden, @Iskluci);
