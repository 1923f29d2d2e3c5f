-- Stand-in for SQL Server: procedure sp_BlagSumKPZaGrupa @Sifra_Nal, @Broj_Nal, @KasaGrupa, @Sifra_Nac,
-- @Iznos OUTPUT (MaskKasStav, a-kasa: F10 in a payout's amount, the group typed in the question):
-- the sum of the statement's receipts (KasStav P, Dolzi) of that cash group, of the payment method
-- @Sifra_Nac when given.
SELECT IFNULL(SUM(Dolzi), 0) AS Iznos FROM KasStav
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INT) AND Broj_Nal = CAST(@Broj_Nal AS INT) AND P_I = 'P'
  AND upper(IFNULL(KasaGrupa, '')) = upper(rtrim(@KasaGrupa))
  AND (@Sifra_Nac IS NULL OR Sifra_Nac = @Sifra_Nac);
