-- Stand-in for SQL Server: procedure sp_SpecifikacijaNaCekovi, the specification of cheques
-- (a-spec_cekovi, IzvPopis.SpecCekovi) by account, bank, entry and due dates; a NULL filter takes all.
SELECT c.Datum_Vnes, c.KojaSmetka, s.ImeSmetka, c.Br_Cek, c.Br_Tekovna, c.Dat_Dosp, c.Iznos, c.Sifra_Ban, b.ImeBanka, c.Opis
FROM Cekovi c LEFT JOIN Banki b ON b.Sifra_Ban = c.Sifra_Ban LEFT JOIN BankSmetki s ON s.KojaSmetka = c.KojaSmetka
WHERE (@KojaSmetka IS NULL OR c.KojaSmetka = rtrim(@KojaSmetka))
  AND (@Sifra_Ban IS NULL OR c.Sifra_Ban = CAST(@Sifra_Ban AS INTEGER))
  AND (@Datum_Vnes_Od IS NULL OR date(c.Datum_Vnes) >= date(@Datum_Vnes_Od))
  AND (@Datum_Vnes_Do IS NULL OR date(c.Datum_Vnes) <= date(@Datum_Vnes_Do))
  AND (@Datum_Dosp_Od IS NULL OR date(c.Dat_Dosp) >= date(@Datum_Dosp_Od))
  AND (@Datum_Dosp_Do IS NULL OR date(c.Dat_Dosp) <= date(@Datum_Dosp_Do))
ORDER BY c.Datum_Vnes, c.Br_Cek;
