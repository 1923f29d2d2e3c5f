-- Stand-in for SQL Server: procedure sp_Anal_MatDok_Ambalaza (IzvMater.AAnalMatDok.vb AAnalMatDok; a-analmatdok
-- "Po art" with Konfig AmbalPoDok D and "Ambalaza" ticked: the packaging subreport): the packaging
-- items (articles of the packaging catalogue KatAmb) of the documents the analysis picks (view
-- AnalStavr), per packaging article: pieces in, pieces out, their weight and value. Filters (a null
-- one lets everything through): unit (@Sifra_OE, or the list @KoiOE), document and journal type,
-- receiving unit, number ranges, document dates (on the entry date with @PoKojDatum 'V'), the date of the
-- journal (Nalozi) the document is posted in, client, object, Sifra_Za, direction.
SELECT s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       ROUND(SUM(s.Kolic) * IFNULL(a.Tezina_Amb, 0), 3) AS Tezina, SUM(s.Iznos) AS Iznos, a.Povratna
FROM AnalStavr s JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok) AND (@Sifra_Nal IS NULL OR s.Sifra_Nal = @Sifra_Nal)
  AND (@Sifra_Prim IS NULL OR s.Sifra_Prim = @Sifra_Prim)
  AND (@Broj_Nal_Od IS NULL OR s.Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR s.Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR s.Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR s.Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN s.Datum_Vnes ELSE s.Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN s.Datum_Vnes ELSE s.Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR s.Sifra_Obj = @Sifra_Obj)
  AND (@Sifra_Za IS NULL OR s.Sifra_Za = @Sifra_Za) AND (@VlIzl IS NULL OR s.VlIzl = @VlIzl)
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = s.Sifra_Nal AND n.Broj_Nal = s.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
