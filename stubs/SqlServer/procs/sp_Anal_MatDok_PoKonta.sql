-- Stand-in for SQL Server: procedure sp_Anal_MatDok_PoKonta, the account part of the analytics of
-- material documents (a-det_preg_matdok with Konfig konto_vo_kata D, IzvMater.DetalenMatDok: the
-- accounts are kept in the article catalogue, KatArt.kto): the items of the documents sp_Anal_MatDok
-- lists (the same filters as sp_Anal_MatDok_PoTarifi; @Kto keeps one account) summed per article
-- account and, with @PoPOsn 'D', per tax rate: quantity, value without tax, discount, tax, value with
-- tax and the purchase value; the journal dates and @KoiOE_Prim as sp_Anal_MatDok_PoTarifi's.
SELECT IFNULL(k.kto, '') AS Kto, CASE WHEN @PoPOsn = 'D' THEN s.POsn END AS POsn, SUM(s.Kolic) AS Kolic, SUM(s.Iznos) AS Iznos,
       SUM(s.Rabat) AS Rabat, SUM(s.Danok) AS Danok, SUM(s.Iznos) + SUM(s.Danok) AS IznosSoDanok,
       ROUND(SUM(s.Kolic * s.NabCena), 2) AS NabVr
FROM AnalStavr s LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Art IS NOT NULL AND (@Kto IS NULL OR k.kto = @Kto)
  AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_OE || ',%')
  AND (@Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (@TipDok IS NULL OR ',' || @TipDok || ',' LIKE '%,' || Sifra_Dok || ',%')
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = @Sifra_Nal)
  AND (@Broj_Nal_Od IS NULL OR Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR Broj_Nal <= @Broj_Nal_Do)
  AND (@Broj_Dok_Od IS NULL OR Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR Broj_Dok <= @Broj_Dok_Do)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR VlIzl = @VlIzl)
  AND (@Sifra_Za IS NULL OR Sifra_Za = @Sifra_Za) AND (@Sifra_Prim IS NULL OR Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Obj IS NULL OR Sifra_Obj = @Sifra_Obj) AND (@Sifra_Mest IS NULL OR Sifra_Mest = @Sifra_Mest)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat) AND (@Spremil IS NULL OR Spremil = @Spremil)
  AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div) AND (@Sifra_Prev IS NULL OR Sifra_Prev = @Sifra_Prev)
  AND (@DogBr IS NULL OR DogBr = @DogBr)
  AND (@PecFisc IS NULL OR (@PecFisc = 'D' AND Pec_Fisc <> 0) OR (@PecFisc = 'N' AND Pec_Fisc = 0))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = s.Sifra_Nal AND n.Broj_Nal = s.Broj_Nal
       AND date(n.Datum_Nal) BETWEEN date(IFNULL(@Datum_Nal_Od, '0001-01-01')) AND date(IFNULL(@Datum_Nal_Do, '9999-12-31'))))
  AND (@KoiOE_Prim IS NULL OR s.Sifra_Prim IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE_Prim))
GROUP BY IFNULL(k.kto, ''), CASE WHEN @PoPOsn = 'D' THEN s.POsn END
ORDER BY 1, 2 DESC;
