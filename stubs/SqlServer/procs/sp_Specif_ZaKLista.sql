-- Stand-in for SQL Server: procedure sp_Specif_ZaKLista (a-klpokart, PodgPresmQualerexKart): the
-- invoices of buyers (@Sifra_Za 1) or suppliers (2) of the period (unit, account and client range
-- where given) with what closed them (Zatv: one row per payment, at its date) and what is still
-- open (one row at @DatumPresm); @KoiFri P paid in full, N unpaid, D partly paid, X unpaid or
-- partly paid, S all. Ordered by client, as the screen makes one interest list per client. With
-- @DaliDev D (foreign currency) only the invoices in the currency @SImeVal (KojaVal), their amounts
-- and payments in it (Dev_Dolzi / Dev_Pobaruva, Zatv.Iznos_Dev).
WITH Fak AS (
    SELECT f.AnID, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok, f.BrojDok, f.Sifra_Kup, date(f.Datum_Dok) AS Datum_Dok, IFNULL(f.Rok, 0) AS Rok,
        CASE WHEN @DaliDev = 'D' THEN CASE WHEN @Sifra_Za = '2' THEN f.Dev_Pobaruva ELSE f.Dev_Dolzi END
             ELSE CASE WHEN @Sifra_Za = '2' THEN f.Pobaruva ELSE f.Dolzi END END AS Iznos,
        IFNULL((SELECT SUM(CASE WHEN @DaliDev = 'D' THEN z.Iznos_Dev ELSE z.Iznos END) FROM Zatv z WHERE z.AnId2 = f.AnID), 0) AS Plateno
    FROM ANFINDOK f
    WHERE f.Sifra_Za = @Sifra_Za AND (CASE WHEN @Sifra_Za = '2' THEN f.Pobaruva ELSE f.Dolzi END) > 0
        AND (COALESCE(@DaliDev, 'N') <> 'D' OR f.KojaVal = @SImeVal)
        AND date(f.Datum_Dok) BETWEEN date(@Datum_Dok_Od) AND date(@Datum_Dok_Do)
        AND (@KoiKta IS NULL OR f.Kto = @KoiKta) AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od)
        AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do) AND (@Sifra_Oe IS NULL OR f.Sifra_OE = CAST(@Sifra_Oe AS INTEGER))
        AND (IFNULL(@Koi_Oe, '') = '' OR ',' || @Koi_Oe || ',' LIKE '%,' || f.Sifra_OE || ',%')
), Izbrani AS (
    SELECT * FROM Fak WHERE @KoiFri = 'S' OR (@KoiFri = 'P' AND Plateno >= Iznos) OR (@KoiFri = 'N' AND Plateno = 0)
        OR (@KoiFri = 'D' AND Plateno > 0 AND Plateno < Iznos) OR (@KoiFri = 'X' AND Plateno < Iznos)
)
SELECT * FROM (
    SELECT i.Sifra_OE, i.Sifra_Dok, i.Broj_Dok, i.Sifra_Kup, i.AnID AS AnIDF, z.AnId1 AS AnIDU, i.BrojDok,
        CASE WHEN @DaliDev = 'D' THEN z.Iznos_Dev ELSE z.Iznos END AS IznosZatv,
        i.Datum_Dok, i.Rok, date(i.Datum_Dok, '+' || i.Rok || ' days') AS Datum_Dosp, date(u.Datum_Dok) AS DatumZatv
    FROM Izbrani i JOIN Zatv z ON z.AnId2 = i.AnID JOIN ANFINDOK u ON u.AnID = z.AnId1
    UNION ALL
    SELECT i.Sifra_OE, i.Sifra_Dok, i.Broj_Dok, i.Sifra_Kup, i.AnID, NULL, i.BrojDok, i.Iznos - i.Plateno,
        i.Datum_Dok, i.Rok, date(i.Datum_Dok, '+' || i.Rok || ' days'), date(@DatumPresm)
    FROM Izbrani i WHERE i.Plateno < i.Iznos
) ORDER BY Sifra_Kup, Datum_Dok, AnIDF, DatumZatv;
