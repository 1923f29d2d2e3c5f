-- Stand-in for SQL Server: procedure sp_PodigniGst_Kto_Oe_Odk (SrvGlk.ProvStavkaGst): the summary
-- posting (@odkade V) of the journal for the account, unit, currency and division whose client
-- documents are on side @DP (D debit, P credit), which a new client document joins.
-- @DaliDev (a currency journal or not) chooses nothing more here: the currency is matched by @KojaVal.
SELECT g.GStID AS gstid FROM GStav g
WHERE g.Sifra_Nal = CAST(@sifra_nal AS INTEGER) AND g.Broj_Nal = CAST(@broj_nal AS INTEGER) AND g.Kto_Anal = @kto_anal
  AND g.Sifra_OE IS CAST(@sifra_oe AS INTEGER) AND g.OdKade = @odkade AND COALESCE(g.KojaVal, '') = COALESCE(@KojaVal, '')
  AND COALESCE(g.Sifra_Div, '') = COALESCE(@Sifra_Div, '')
  AND EXISTS (SELECT 1 FROM AvtVrski v WHERE v.GStID = g.GStID AND ((v.Dolzi + v.Dev_Dolzi <> 0) = (@DP = 'D')));
