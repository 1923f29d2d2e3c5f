-- Stand-in for SQL Server: procedure sp_PodigniGstFinKluc @GstID (a-gknal with Konfig finizvsys D, a
-- posting on an account of class 4 or 7 moved onto: BazaTenokGstFinKluc.PodigniFinKluc): the
-- financial keys the posting is spread by, in their order, from GstFinKluc.
SELECT RbrStavka, Sifra_Kluc, Iznos, Tip_Podatok, Sifra_Podatok, ProcentKluc, ZabelKluc, Sifra_Kl_Sleden, Iskluci
FROM GstFinKluc WHERE GstID = @GstID ORDER BY RbrStavka;
