-- Stand-in for SQL Server: procedure sp_Komint_PrethPromet (IzvFin.KartIOS, a card or statement
-- from a date on): the client's turnover before the dates asked (the same documents as
-- sp_KartIOS_Komint) in the outputs @Dolzi, @Pobaruva, @Plateno_Dolzi, @Plateno_Pobar and the
-- negative amounts @DolziNeg, @PobaruvaNeg; by the same unit group @Koi_OE, salesmen's group
-- @KoiPat and division @Sifra_Div. @KoiFri (S card, N statement) changes nothing in the sums.
-- @Baza2 goes only to sp_Komint_PrethPromet_DveBazi (a second database the stand-in has not). The
-- buyer-and-supplier card (IzvFin.KartKupDob, "i kako dob.") sends @Sifra_Za '0' (both sides) and
-- the second account @Kto2, left out with its "kontra" box (@KFKto2 'D'), as sp_KartIOS_Komint reads them.
SELECT COALESCE(SUM(CASE WHEN Dolzi > 0 THEN Dolzi ELSE 0 END), 0) AS Dolzi,
       COALESCE(SUM(CASE WHEN Pobaruva > 0 THEN Pobaruva ELSE 0 END), 0) AS Pobaruva,
       COALESCE(SUM(Plateno_Dolzi), 0) AS Plateno_Dolzi, COALESCE(SUM(Plateno_Pobar), 0) AS Plateno_Pobar,
       COALESCE(SUM(CASE WHEN Dolzi < 0 THEN Dolzi ELSE 0 END), 0) AS DolziNeg,
       COALESCE(SUM(CASE WHEN Pobaruva < 0 THEN Pobaruva ELSE 0 END), 0) AS PobaruvaNeg
FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR @Sifra_Za = '0' OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto OR (Kto = @Kto2 AND IFNULL(@KFKto2, 'N') <> 'D'))
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Koi_OE IS NULL OR Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@KoiPat IS NULL OR CAST(Sifra_Pat AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @KoiPat))
  AND (@Sifra_Div IS NULL OR CAST(Sifra_Div AS INT) = CAST(@Sifra_Div AS INT));
