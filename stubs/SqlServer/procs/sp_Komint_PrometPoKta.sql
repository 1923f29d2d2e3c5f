-- Stand-in for SQL Server: procedure sp_Komint_PrometPoKta (IzvFin.KartIOS, the card's subreport;
-- IzvFin.DevKart, the foreign-currency card's): the client's debit, credit and balance per account
-- over the card's documents, by the card's filters: side, dates, unit, account, journal type,
-- sales person (@Sifra_Pat, or the salesmen's group @KoiPat), division @Sifra_Div and the units of
-- the unit group @Koi_OE (SGrOrg); with @Dev 'D' (the foreign-currency card) only the documents in
-- a currency (@KojaVal the one asked). @KoiFri (S card) chooses the card's layout, not its rows.
SELECT Kto AS kto, COALESCE(n.ImeAnal, '') AS imeanal, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva, SUM(Dolzi) - SUM(Pobaruva) AS saldo
FROM KomintDok k LEFT JOIN Anal n ON n.Kto_Anal = k.Kto
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Koi_OE IS NULL OR Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@KoiPat IS NULL OR CAST(Sifra_Pat AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @KoiPat))
  AND (@Sifra_Div IS NULL OR CAST(Sifra_Div AS INT) = CAST(@Sifra_Div AS INT))
  AND (COALESCE(@Dev, 'N') <> 'D' OR (Izvor = 'F' AND DokID IN (SELECT AnID FROM ANFINDOK
       WHERE COALESCE(KojaVal, '') <> '' AND (@KojaVal IS NULL OR KojaVal = @KojaVal))))
GROUP BY Kto ORDER BY Kto;
