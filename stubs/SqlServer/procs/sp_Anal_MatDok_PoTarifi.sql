-- Stand-in for SQL Server: procedure sp_Anal_MatDok_PoTarifi, the tax-rate part of the analytics of
-- material documents (a-det_preg_matdok, IzvMater.DetalenMatDok) and the turnover by tax rate
-- (a-promtar, IzvMater.PromTar): the items of the documents sp_Anal_MatDok lists (the same filters),
-- summed per tax rate (PTar, POsn): value without tax, discount, tax and value with tax; for the
-- turnover by tax rate (IzvPreglMater.FormirajTabela) also as MagIznos, MagIznosDan and Danok1, with
-- the purchase value (NabIznos, NabVr) and its tax (PDanok1). @KFSifra_Nal 'D' (a-promtar's "kontra"
-- by the journal type) leaves out journal type @Sifra_Nal instead; @PoKojDatum 'V' ("Datum vnes") puts
-- the date range on the entry date; @PoOrgEd 'D' (a-promtar by unit) sums per unit and tax rate.
-- @PoTarifi: fixed by each caller (D a-promtar, N a-det_preg_matdok); the sums are per tax rate for both.
-- @Datum_Nal_Od/Do: the date of the journal (Nalozi) the document is posted in; @KoiOE_Prim
-- (a-det_preg_matdok's receiving units' group) the receiving units of that group (SGrOrg).
-- @SoRazlCeni (a-promtar by unit, "Prom. ceni"): whether the report shows the price changes
-- (IzvPreglMater.PromTar); the items' sums per tax rate do not depend on it.
SELECT CASE WHEN @PoOrgEd = 'D' THEN Sifra_OE END AS Sifra_OE, PTar, POsn, POsn AS POsnPren, SUM(Kolic) AS Kolic, SUM(Iznos) AS Iznos, SUM(Rabat) AS Rabat, SUM(Danok) AS Danok,
       SUM(Iznos) + SUM(Danok) AS IznosSoDanok, SUM(Iznos) AS MagIznos, SUM(Iznos) + SUM(Danok) AS MagIznosDan,
       SUM(Danok) AS Danok1, 0 AS Danok2, ROUND(SUM(Kolic * NabCena), 2) AS NabIznos, ROUND(SUM(Kolic * NabCena), 2) AS NabVr,
       ROUND(SUM(Kolic * NabCena * POsn / 100.0), 2) AS PDanok1, 0 AS PDanok2
FROM AnalStavr
WHERE Sifra_Art IS NOT NULL
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || Sifra_Dok || ',%')
  AND (@Sifra_Nal IS NULL OR IFNULL(Sifra_Nal = @Sifra_Nal, 0) <> (IFNULL(@KFSifra_Nal, 'N') = 'D'))
  AND (@Broj_Nal_Od IS NULL OR Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR CASE WHEN @PoKojDatum = 'V' THEN Datum_Vnes ELSE Datum_Dok END < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Za IS NULL OR Sifra_Za = @Sifra_Za) AND (@Sifra_Prim IS NULL OR Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat) AND (@Spremil IS NULL OR Spremil = @Spremil)
  AND (@Sifra_Div IS NULL OR Sifra_Div = @Sifra_Div) AND (@Sifra_Prev IS NULL OR Sifra_Prev = @Sifra_Prev)
  AND (@DogBr IS NULL OR DogBr = @DogBr)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D' AND Pec_Fisc <> 0) OR (@PecFisc = 'N' AND Pec_Fisc = 0))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = AnalStavr.Sifra_Nal AND n.Broj_Nal = AnalStavr.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
  AND (@KoiOE_Prim IS NULL OR Sifra_Prim IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE_Prim))
GROUP BY CASE WHEN @PoOrgEd = 'D' THEN Sifra_OE END, POsn, PTar
ORDER BY CASE WHEN @PoOrgEd = 'D' THEN Sifra_OE END, POsn DESC;
