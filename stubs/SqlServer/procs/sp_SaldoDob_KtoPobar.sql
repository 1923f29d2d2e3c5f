-- Stand-in for SQL Server: procedure sp_SaldoDob_KtoPobar (IzvMater.PromArt.vb PromArt; a-promart for one
-- partner, valued, with Konfig SaldoDobVoPromArt D: the subreport under the turnover): the partner's
-- balance by account from its documents (KomintDok), on the accounts of the list @KoiKta (Konfig
-- KontaDobVoPromArt, e.g. "2200,2201"; every account when NULL), in unit @Sifra_OE or the units of the
-- list @KoiOE, between the optional journal and document dates: debit, credit and what is owed to the
-- partner (credit less debit).
SELECT d.Kto, a.ImeAnal, SUM(d.Dolzi) AS Dolzi, SUM(d.Pobaruva) AS Pobaruva, SUM(d.Pobaruva - d.Dolzi) AS Saldo
FROM KomintDok d LEFT JOIN Anal a ON a.Kto_Anal = d.Kto
WHERE d.Sifra_Kup = @Sifra_Kup
  AND (@KoiKta IS NULL OR ',' || REPLACE(REPLACE(@KoiKta, ' ', ''), '''', '') || ',' LIKE '%,' || d.Kto || ',%')
  AND (@Sifra_OE IS NULL OR d.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || d.Sifra_OE || ',%')
  AND (@Datum_Nal_Od IS NULL OR d.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR d.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dok_Od IS NULL OR d.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR d.Datum_Dok <= @Datum_Dok_Do)
GROUP BY d.Kto
ORDER BY d.Kto;
