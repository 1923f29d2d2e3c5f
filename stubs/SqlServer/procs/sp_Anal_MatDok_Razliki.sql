-- Stand-in for SQL Server: procedure sp_Anal_MatDok_Razliki, the financial differences beside the
-- analytics of material documents (a-analmatdok "Meni fin razl", IzvMater.AnalMatDok, a subreport):
-- the financial differences (RazlFin) of unit @Sifra_OE (or the list @KoiOE; all when both are
-- null) dated @Datum_Dok_Od to @Datum_Dok_Do, each with its article and its amount on entry (Vlez)
-- or exit (Izlez), with the tax of its rate when @SoDanok is 'D'. @PoKojDatum ('D' by the document's
-- date) has no other date to pick here.
SELECT r.Sifra_oe AS Sifra_OE, r.Broj_RazlFin, r.Datum_Dok, r.Sifra_Art, a.ImeArt, r.VlIzl,
       ROUND(CASE WHEN r.VlIzl = 'V' THEN IFNULL(r.Iznos_Razl, 0) ELSE 0 END * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(r.POsn, 0) / 100.0 ELSE 1 END, 2) AS Vlez,
       ROUND(CASE WHEN r.VlIzl = 'I' THEN IFNULL(r.Iznos_Razl, 0) ELSE 0 END * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(r.POsn, 0) / 100.0 ELSE 1 END, 2) AS Izlez
FROM RazlFin r LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art
WHERE (@Sifra_OE IS NULL OR r.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || r.Sifra_oe || ',%')
  AND (@Datum_Dok_Od IS NULL OR date(r.Datum_Dok) >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR date(r.Datum_Dok) <= date(@Datum_Dok_Do))
ORDER BY r.Datum_Dok, r.Broj_RazlFin;
