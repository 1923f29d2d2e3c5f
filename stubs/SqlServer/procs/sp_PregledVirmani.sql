-- Stand-in for SQL Server: procedure sp_PregledVirmani, the list of stored payment orders
-- (IzvExcel.VirmanIzv, a-virman's list tab): the orders of the ordering party, recipient, their
-- banks, print, value and document dates (inclusive), amount range, document and form
-- (@KoiVirmani PP10/PP30/PP40/PP50) given, NULL meaning any; a row's VirID reopens the order.
-- Named only: @PodrediPo (always K, by recipient, from its only caller ObrKnizIzvod).
SELECT v.VirID, v.Sifra_Virman, v.Sifra_Nal, IFNULL(n.ImeKup, '') AS ImeNal, v.Sifra_Prim, IFNULL(p.ImeKup, '') AS ImePrim,
       v.Iznos, v.Pov_Nal, v.Pov_Prim, v.Cel, v.Dat_Pec, v.Dat_Upl, v.Dat_Val
FROM Virmani v LEFT JOIN Komint n ON n.Sifra_Kup = v.Sifra_Nal LEFT JOIN Komint p ON p.Sifra_Kup = v.Sifra_Prim
WHERE (@Sifra_Nal IS NULL OR v.Sifra_Nal = @Sifra_Nal) AND (@Sifra_Ban_Nal IS NULL OR v.Sifra_Ban_Nal = @Sifra_Ban_Nal)
  AND (@Sifra_Prim IS NULL OR v.Sifra_Prim = @Sifra_Prim) AND (@Sifra_Ban_Prim IS NULL OR v.Sifra_Ban_Prim = @Sifra_Ban_Prim)
  AND (@Dat_Pec_Od IS NULL OR v.Dat_Pec >= date(@Dat_Pec_Od)) AND (@Dat_Pec_Do IS NULL OR v.Dat_Pec < date(@Dat_Pec_Do, '+1 day'))
  AND (@Dat_Val_Od IS NULL OR v.Dat_Val >= date(@Dat_Val_Od)) AND (@Dat_Val_Do IS NULL OR v.Dat_Val < date(@Dat_Val_Do, '+1 day'))
  AND (@Dat_Dok_Od IS NULL OR v.Dat_Dok >= date(@Dat_Dok_Od)) AND (@Dat_Dok_Do IS NULL OR v.Dat_Dok < date(@Dat_Dok_Do, '+1 day'))
  AND (@Iznos_Od IS NULL OR v.Iznos >= @Iznos_Od) AND (@Iznos_Do IS NULL OR v.Iznos <= @Iznos_Do)
  AND (@Sifra_OE IS NULL OR v.Sifra_Oe = @Sifra_OE) AND (@Sifra_Dok IS NULL OR v.Sifra_Dok = @Sifra_Dok)
  AND (@Broj_Dok IS NULL OR v.Broj_Dok = @Broj_Dok) AND (@KoiVirmani IS NULL OR v.Sifra_Virman = @KoiVirmani)
ORDER BY v.VirID;
