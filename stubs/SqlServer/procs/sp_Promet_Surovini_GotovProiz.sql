-- Stand-in for SQL Server: procedure sp_Promet_Surovini_GotovProiz (a-prom_sur for a raw-material store,
-- OrgEd.TipMag 'S', and a-prom_gotpr for a finished-goods store, 'G'; IzvProizvodstvo.PromSurGotPr):
-- the turnover of each article in unit @Sifra_OE from its document items (Stavr, VlIzl 'V' in, 'I'
-- out): the stock before @Datum_Od (PocSostojba), what came in and went out from @Datum_Od to
-- @Datum_Do, and the stock after (Sostojba); articles @Sifra_Art_Od .. @Sifra_Art_Do (NULL: any).
SELECT x.Sifra_Art, a.ImeArt, a.EdMera, x.PocSostojba, x.Vlez, x.Izlez, x.PocSostojba + x.Vlez - x.Izlez AS Sostojba
FROM (SELECT s.Sifra_Art,
          SUM(CASE WHEN @Datum_Od IS NOT NULL AND date(s.Datum_Dok) < date(@Datum_Od) THEN CASE WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE s.Kolic END ELSE 0 END) AS PocSostojba,
          SUM(CASE WHEN (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
          SUM(CASE WHEN (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez
      FROM Stavr s
      WHERE s.Sifra_OE = @Sifra_OE AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
        AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      GROUP BY s.Sifra_Art) x
LEFT JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art
ORDER BY x.Sifra_Art;
