-- Stand-in for SQL Server: procedure sp_Pregl_Kasov @Sifra_Nal, @Broj_Dok, @Broj_DokDo, @P_I [, @TipBlag],
-- the cash receipts (P) or payout slips (I) of cash book @Sifra_Nal numbered @Broj_Dok .. @Broj_DokDo
-- to print (IzvFin.KasaPrimi, a-kasa_primi): the entries with the client's name and place and the
-- currency's name (ImeVal, empty for denars).
SELECT k.*, IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(NULLIF(k.SMesto, ''), IFNULL(m.SMesto, '')) AS SMesto,
       IFNULL(v.ImeVal, '') AS ImeVal, CASE WHEN k.P_I = 'P' THEN k.Dolzi ELSE k.Pobaruva END AS Iznos
FROM KasStav k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup LEFT JOIN KrsLista v ON CAST(v.SImeVal AS TEXT) = k.KojaVal
WHERE k.Sifra_Nal = @Sifra_Nal AND k.P_I = @P_I AND k.Broj_Dok BETWEEN @Broj_Dok AND @Broj_DokDo
  AND (@TipBlag IS NULL OR k.TipBlag = @TipBlag)
ORDER BY k.Broj_Dok, k.KStaID;
