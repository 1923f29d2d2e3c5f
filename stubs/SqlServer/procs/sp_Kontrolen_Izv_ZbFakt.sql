-- Stand-in for SQL Server: procedure sp_Kontrolen_Izv_ZbFakt (a-KontrZbDok, IzvMater.KontrZbDokr): the
-- delivery notes of a group of units (@Sifra_GrOrg), of up to three types, in a period, of a carrier,
-- each with the collective invoice that holds it; in the outputs the notes' value, tax and count
-- (@PoIsprat, @Danok_Isprat, @Br_Isprat), those of the notes gathered into collective invoices
-- (@PoDok, @Danok_Dok, @Br_Isprat_Dok), the number of those invoices (@Br_Dok) and what is not yet
-- invoiced (@PoIspZbFakt, @Danok_IspZbFakt).
WITH Isp AS (
    SELECT d.*, z.Sifra_OE AS ZbOe, z.Sifra_Dok AS ZbDok, z.Broj_Dok AS ZbBroj
    FROM Dokr d
    LEFT JOIN DokrZbSta s ON s.DokrID = d.DokrID
    LEFT JOIN DokrZb z ON z.Sifra_OE = s.Sifra_OE AND z.Sifra_Dok = s.Sifra_Dok AND z.Broj_Dok = s.Broj_Dok
    WHERE (@Sifra_GrOrg IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sifra_GrOrg))
      AND d.Sifra_dok IN (@Sifra_Dok, @Sifra_Dok2, @Sifra_Dok3)
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Sifra_Prev IS NULL OR d.Sifra_Prev = @Sifra_Prev))
SELECT i.Sifra_oe, i.Sifra_dok AS Sifra_Dok, i.Broj_dok AS Broj_Dok, i.Datum_dok AS Datum_Dok, i.Sifra_Kup, k.ImeKup, i.Sifra_Prev,
       i.Toc200, IFNULL(i.Danok1, 0) + IFNULL(i.Danok2, 0) AS Danok,
       IFNULL(i.ZbOe || '/' || i.ZbDok || '/' || i.ZbBroj, '') AS ZbDokument,
       t.PoIsprat, t.Danok_Isprat, t.Br_Isprat, t.PoDok, t.Danok_Dok, t.Br_Isprat_Dok, t.Br_Dok,
       t.PoIsprat - t.PoDok AS PoIspZbFakt, t.Danok_Isprat - t.Danok_Dok AS Danok_IspZbFakt
FROM Isp i
LEFT JOIN Komint k ON k.Sifra_Kup = i.Sifra_Kup
JOIN (SELECT IFNULL(SUM(Toc200), 0) AS PoIsprat, IFNULL(SUM(IFNULL(Danok1, 0) + IFNULL(Danok2, 0)), 0) AS Danok_Isprat, COUNT(*) AS Br_Isprat,
             IFNULL(SUM(CASE WHEN ZbBroj IS NOT NULL THEN Toc200 END), 0) AS PoDok,
             IFNULL(SUM(CASE WHEN ZbBroj IS NOT NULL THEN IFNULL(Danok1, 0) + IFNULL(Danok2, 0) END), 0) AS Danok_Dok,
             COUNT(ZbBroj) AS Br_Isprat_Dok, COUNT(DISTINCT ZbOe || '/' || ZbDok || '/' || ZbBroj) AS Br_Dok
      FROM Isp) t
ORDER BY i.Sifra_oe, i.Sifra_dok, i.Broj_dok;
