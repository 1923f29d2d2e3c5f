-- Stand-in for SQL Server: procedure sp_SpecifikacijaNaCekovi_Zbirna (a-spec_cekovi with "print payment
-- orders" ticked, PodgSpecCekovi.NajdiPodZaDok): one payment order a cheques' bank and our account, for
-- the cheques (Cekovi) of account @KojaSmetka, bank @Sifra_Ban, entry dates @Datum_Vnes_Od..Do and due
-- dates @Datum_Dosp_Od..Do (a NULL filter takes all), as sp_SpecifikacijaNaCekovi lists them: the
-- bank pays (its name, its account ZiroSkaNBRM at the central bank) the cheques' total to our account
-- (BankSmetki's ZiroSka as Smetka, its name as Banka).
SELECT b.ImeBanka, b.ZiroSkaNBRM, s.ZiroSka AS Smetka, s.ImeSmetka AS Banka, SUM(c.Iznos) AS Iznos
FROM Cekovi c LEFT JOIN Banki b ON b.Sifra_Ban = c.Sifra_Ban LEFT JOIN BankSmetki s ON s.KojaSmetka = c.KojaSmetka
WHERE (@KojaSmetka IS NULL OR c.KojaSmetka = rtrim(@KojaSmetka))
  AND (@Sifra_Ban IS NULL OR c.Sifra_Ban = CAST(@Sifra_Ban AS INTEGER))
  AND (@Datum_Vnes_Od IS NULL OR date(c.Datum_Vnes) >= date(@Datum_Vnes_Od))
  AND (@Datum_Vnes_Do IS NULL OR date(c.Datum_Vnes) <= date(@Datum_Vnes_Do))
  AND (@Datum_Dosp_Od IS NULL OR date(c.Dat_Dosp) >= date(@Datum_Dosp_Od))
  AND (@Datum_Dosp_Do IS NULL OR date(c.Dat_Dosp) <= date(@Datum_Dosp_Do))
GROUP BY c.Sifra_Ban, c.KojaSmetka
ORDER BY c.Sifra_Ban, c.KojaSmetka;
