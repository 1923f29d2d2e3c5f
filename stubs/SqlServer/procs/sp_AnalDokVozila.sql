-- Stand-in for SQL Server: procedure sp_AnalDokVozila (a-analvoz, a-kart-voz: IzvCD.AnalDokVozila): the
-- document lines of vehicles (articles with a row in Vozila), one row a line with its document, partner,
-- the chassis number (KontrSer, else the vehicle's BrSasija), engine, quantity and value; filters
-- @Sifra_OE or group @KoiOE, directions (@VlezDali / @IzlezDali, all with @SiteVlIzlDali), @Sifra_Art,
-- @KontrSer, the types in @Sifra_Dok_List (comma separated), the document dates and numbers, @Sifra_Kup
-- and @Sifra_Pat. Also the journal type, numbers and dates (@Sifra_Nal, @Broj_Nal_Od/Do, @Datum_Nal_Od/Do:
-- the journal Nalozi the document is posted in), @PoKojDatum 'V' ("Datum vnes") the document dates on
-- the entry date, @Sifra_Obj, @Sifra_Mest, @Sifra_Nivo, the operator @Sifra_Oper (Dokr.Sifra_Kor), the
-- serial's chassis (@KontrSerExt) and other (@AltKontrSer) numbers (KatSerKlas), and the transfers in
-- and out (@VlezPrenDali, @IzlezPrenDali: documents with a receiving unit, Sifra_Prim). SerBr repeats the chassis number for the row's print choice (IzvPreglCD).
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok, d.VlIzl,
       d.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt, IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AS KontrSer,
       IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AS SerBr, v.BrMotor,
       v.GodProiz, s.Kolic, s.DokCena AS Cena, ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN Vozila v ON v.Sifra_Art = s.Sifra_Art
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@SiteVlIzlDali = 'D' OR (@VlezDali = 'D' AND d.VlIzl = 'V') OR (@IzlezDali = 'D' AND d.VlIzl = 'I')
       OR (@VlezPrenDali = 'D' AND d.VlIzl = 'V' AND IFNULL(d.Sifra_Prim, 0) <> 0)
       OR (@IzlezPrenDali = 'D' AND d.VlIzl = 'I' AND IFNULL(d.Sifra_Prim, 0) <> 0)
       OR (@SiteVlIzlDali IS NULL AND @VlezDali IS NULL AND @IzlezDali IS NULL AND @VlezPrenDali IS NULL AND @IzlezPrenDali IS NULL))
  AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@KontrSer IS NULL OR IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) = @KontrSer)
  AND (@Sifra_Dok_List IS NULL OR ',' || replace(@Sifra_Dok_List, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
  AND (@Datum_Dok_Od IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE d.Datum_dok END) >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE d.Datum_dok END) <= date(@Datum_Dok_Do))
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od)
  AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Nal IS NULL OR d.Sifra_nal = @Sifra_Nal)
  AND (@Broj_Nal_Od IS NULL OR d.Broj_nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR d.Broj_nal <= @Broj_Nal_Do)
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = d.Sifra_nal AND n.Broj_Nal = d.Broj_nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR d.Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Nivo IS NULL OR d.Sifra_Nivo = @Sifra_Nivo) AND (@Sifra_Oper IS NULL OR d.Sifra_Kor = @Sifra_Oper)
  AND (@KontrSerExt IS NULL OR EXISTS (SELECT 1 FROM KatSerKlas c WHERE c.Sifra_Art = s.Sifra_Art
       AND c.KontrSer = IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AND c.KontrSerExt = @KontrSerExt))
  AND (@AltKontrSer IS NULL OR EXISTS (SELECT 1 FROM KatSerKlas c WHERE c.Sifra_Art = s.Sifra_Art
       AND c.KontrSer = IFNULL(NULLIF(s.KontrSer, ''), v.BrSasija) AND c.AltKontrSer = @AltKontrSer))
ORDER BY d.Datum_dok, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, s.RBr;
